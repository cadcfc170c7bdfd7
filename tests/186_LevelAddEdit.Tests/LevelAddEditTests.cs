/*
 * Tests for the LevelAddEdit add-in, run against the host's static session. Each test gets its own
 * temporary folder and a new design file with the add-in loaded. They cover the add-in's key-ins,
 * adding and editing levels, commenting and restoring capability lines in a config file, and
 * applying an element template. The host state is shared across tests, which is why the assembly
 * turns off parallel runs. Dispose resets the host and removes the folder.
 */
using System;
using System.IO;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;
using Bentley.MstnPlatformNET;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LevelAddEdit.Tests
{
    /// <summary>The LevelAddEdit add-in loaded through ustation.exe's mdl load on a design file made for each test.</summary>
    public class LevelAddEditTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own GUID-named folder
        /// and design file.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "leveladdedit-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The add-in DLL must sit in the test assembly's base directory.
        /// </summary>
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LevelAddEdit.dll");

        public LevelAddEditTests()
        {
            Directory.CreateDirectory(dir);
            // Resetting first keeps levels and models from an earlier test out of this one; the
            // add-in is loaded after the new file, so it works on that file.
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "levels.dgn") + "\"", "mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            // The host is reset before the folder is deleted, so levels.dgn is no longer the
            // active design when its folder goes.
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        [Fact]
        public void KeyinsLevelAddAndLevelEdit_RunThroughTheKeyinTable()
        {
            // Both key-ins go through one Run; a failed dispatch shows up as "Key-in failed" or
            // "Unknown" (any case) in the returned output.
            string output = Ustation.Ustation.Run("LevelAddEdit LevelAdd", "LevelAddEdit LevelEdit");
            Assert.DoesNotContain("Key-in failed", output);
            Assert.DoesNotContain("Unknown", output, StringComparison.OrdinalIgnoreCase);
        }

        [Fact]
        public void AddNewLevel_CreatesTheLevelWithItsDefinition()
        {
            // Each field gets a different value so a wrong mapping to the stored definition shows
            // up.
            LevelData data = new LevelData { levelName = "ROADWAY", levelCode = 501, color = 3, lineStyleCode = 2, lineWeight = 4, description = "Road" };
            LevelHandle handle = AddEditLevel.AddNewLevel(data, false);

            Assert.True(handle.IsValid);
            Bentley.Host.LevelData level = HostRuntime.ActiveDesign.FindLevel("ROADWAY");
            LevelDefinition definition = LevelDefinition.Of(level);
            // Color and Weight are unsigned, so the expected array holds 3u and 4u; object arrays
            // compare each element by type as well as value, and a plain 3 would not match.
            Assert.Equal(new object[] { 501, 3u, 2, 4u, "Road", false }, new object[] { definition.Code, definition.Color, definition.LineStyle, definition.Weight, definition.Description, definition.Plot });
        }

        [Fact]
        public void EditLevel_SetsTheCodeOnlyWhenNoOtherLevelHoldsIt()
        {
            // Level A holds code 10 and B holds 20, so B can be asked to take a code that is
            // already used.
            AddEditLevel.AddNewLevel(new LevelData { levelName = "A", levelCode = 10 }, true);
            AddEditLevel.AddNewLevel(new LevelData { levelName = "B", levelCode = 20 }, true);

            // Code 10 belongs to A, so B keeps 20, but the colour in the same call is still
            // applied: only the code change is refused.
            AddEditLevel.EditLevel(new LevelData { levelName = "B", levelCode = 10, color = 7, description = "taken" }, false);
            LevelDefinition b = LevelDefinition.Of(HostRuntime.ActiveDesign.FindLevel("B"));
            Assert.Equal(20, b.Code);
            Assert.Equal(7u, b.Color);
            Assert.False(b.Plot);

            // 30 is held by no level, so this edit changes the code.
            AddEditLevel.EditLevel(new LevelData { levelName = "B", levelCode = 30 }, true);
            Assert.Equal(30, LevelDefinition.Of(HostRuntime.ActiveDesign.FindLevel("B")).Code);
        }

        [Fact]
        public void EditLevel_FailsForALevelThatIsNotThere()
        {
            // Editing a missing level returns null and does not create it.
            Assert.Null(AddEditLevel.EditLevel(new LevelData { levelName = "NOPE" }, true));
            Assert.Null(HostRuntime.ActiveDesign.FindLevel("NOPE"));
        }

        [Fact]
        public void UnlockThenLock_CommentsAndRestoresTheCapabilityLines()
        {
            string cfg = Path.Combine(dir, "PELTELIN.cfg");
            // Both capability lines are covered, one with '=' and one with '>', each with tabs,
            // plus a line that must stay untouched.
            string text = "_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE\n_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE\nOTHER = 1\n";
            File.WriteAllText(cfg, text);

            AddEditLevel.UnlockLevels(cfg);
            // Unlock puts "##" before each _USTN_CAPABILITY line and leaves OTHER as it is.
            Assert.Equal("##_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE\n##_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE\nOTHER = 1\n", File.ReadAllText(cfg));

            AddEditLevel.LockLevels(cfg);
            // Lock must give back the exact original text, tabs and newlines included.
            Assert.Equal(text, File.ReadAllText(cfg));
        }

        [Fact]
        public void UnlockTwiceThenLock_RestoresTheCapabilityLines()
        {
            string cfg = Path.Combine(dir, "PELTELIN.cfg");
            string text = "_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE\n_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE\n";
            File.WriteAllText(cfg, text);

            AddEditLevel.UnlockLevels(cfg);
            // Two unlocks followed by one lock must still restore the original, so repeated
            // unlocking must not leave marks that a single lock cannot remove.
            AddEditLevel.UnlockLevels(cfg);
            AddEditLevel.LockLevels(cfg);
            Assert.Equal(text, File.ReadAllText(cfg));
        }

        [Fact]
        public void ApplyElementTemplate_MovesTheElementToTheTemplateLevel_FalseWithoutTemplate()
        {
            // A level, a line and a template that points at that level; the template path uses a
            // backslash between group and name.
            Ustation.Ustation.Run("level create CURB", "place line 0,0 5,0", "template create Road\\Curb CURB");
            // The line is the only element placed, so it is the first one in the model.
            Element line = Session.Instance.GetActiveDgnModel().GetElements().First();

            // ElementTemplateAddEdit is internal to the add-in; its public static method is called as the add-in would.
            Func<string, bool> apply = path => (bool)typeof(AddEditLevel).Assembly.GetType("LevelAddEdit.ElementTemplateAddEdit")
                .GetMethod("ApplyElementTemplate").Invoke(null, new object[] { path, line, false });
            // A template path that does not exist returns false.
            Assert.False(apply("Road\\None"));
            Assert.True(apply("Road\\Curb"));
            // Single also shows that applying the template moved the line and did not add another
            // element.
            Assert.Equal("CURB", HostRuntime.ActiveModel.Elements.Single().Level);
        }
    }
}
