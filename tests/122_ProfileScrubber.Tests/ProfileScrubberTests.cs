/*
 * Tests ProfileScrubber.exe by launching it under mono with HOME pointed at a fresh temporary
 * folder. MakeHome fills that folder with two profile registry keys, stored as folders because
 * Mono keeps HKCU in files, and two profile folders. Each test builds its own home, runs the tool
 * through Run with product and flag arguments, then checks which of the four folders are still
 * there. Run allows one minute and kills the process if it has not ended.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace ProfileScrubber.Tests
{
    /// <summary>Runs ProfileScrubber.exe in silent mode under a throw-away HOME (Mono keeps HKCU in files there).</summary>
    public class ProfileScrubberTests
    {
        /// <summary>
        /// Paths are relative to the temporary HOME. The two keys differ only in the product
        /// segment of the path, so a test can show that the tool removed the profile key of the
        /// named product alone.
        /// </summary>
        const string CivilKey = @".mono/registry/CurrentUser/software/autodesk/autocad/r25.1/acad-9100:409/profiles/peltelin2026c3d";
        const string AcadKey = @".mono/registry/CurrentUser/software/autodesk/autocad/r25.1/acad-9101:409/profiles/peltelin2026c3d";
        const string CivilFolder = ".config/Autodesk/C3D 2026/enu/Support/Profiles/PELTELIN2026C3D";
        const string AcadFolder = ".config/Autodesk/C3D 2026/enu/Support/Profiles/PELTELIN2026Acad";

        static string MakeHome()
        {
            var home = Path.Combine(Path.GetTempPath(), "scrub-" + Guid.NewGuid().ToString("N"));
            // Every test gets a new GUID-named home, so no run sees another run's leftovers.
            foreach (var dir in new[] { CivilKey, AcadKey, CivilFolder, AcadFolder })
                Directory.CreateDirectory(Path.Combine(home, dir));
            foreach (var key in new[] { CivilKey, AcadKey })
                File.WriteAllText(Path.Combine(home, key, "values.xml"), "<values><value name=\"Profile\" type=\"string\">x</value></values>");
            // Only the Civil folder gets a file, so deleting it means deleting a folder that is
            // not empty.
            File.WriteAllText(Path.Combine(home, CivilFolder, "acad.arg"), "profile");
            return home;
        }

        static void Run(string home, params string[] args)
        {
            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ProfileScrubber.exe");
            // The exe path is quoted because the base directory may contain spaces. The arguments
            // are joined with plain spaces, so no argument may itself contain one. UseShellExecute
            // must be false for EnvironmentVariables to apply.
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", args)) { UseShellExecute = false };
            info.EnvironmentVariables["HOME"] = home;
            // With XDG_CONFIG_HOME unset, Mono falls back to HOME/.config for the user config
            // folder, which is where the profile folders are created.
            info.EnvironmentVariables.Remove("XDG_CONFIG_HOME");
            using (var p = Process.Start(info))
            {
                var ended = p.WaitForExit(60000);
                // The process is killed before the assert fails, so a hung run leaves nothing
                // running.
                if (!ended) p.Kill();
                Assert.True(ended, "ProfileScrubber did not end (a message box is waiting)");
            }
        }

        [Fact]
        public void Civil3DSilentRemovesItsFolderAndProfileKey()
        {
            var home = MakeHome();
            // This test and the next pass the product name in different letter cases.
            Run(home, "Civil3D", "FALSE");
            Assert.False(Directory.Exists(Path.Combine(home, CivilFolder)));
            Assert.False(Directory.Exists(Path.Combine(home, CivilKey)));
            // The other product's folder and key must remain.
            Assert.True(Directory.Exists(Path.Combine(home, AcadFolder)));
            Assert.True(Directory.Exists(Path.Combine(home, AcadKey)));
        }

        [Fact]
        public void AutoCADSilentRemovesItsFolderAndTheProfileKeyUnderItsOwnProduct()
        {
            var home = MakeHome();
            Run(home, "autocad", "false");
            Assert.False(Directory.Exists(Path.Combine(home, AcadFolder)));
            Assert.False(Directory.Exists(Path.Combine(home, AcadKey)));
            Assert.True(Directory.Exists(Path.Combine(home, CivilFolder)));
            Assert.True(Directory.Exists(Path.Combine(home, CivilKey)));
        }

        /// <summary>
        /// The cases are zero arguments, a product the tool does not handle, and three arguments.
        /// </summary>
        [Theory]
        [InlineData()]
        [InlineData("map3d", "false")]
        [InlineData("civil3d", "false", "extra")]
        public void NoArgumentsUnknownProductOrTooManyArgumentsDeleteNothing(params string[] args)
        {
            var home = MakeHome();
            Run(home, args);
            foreach (var dir in new[] { CivilKey, AcadKey, CivilFolder, AcadFolder })
                Assert.True(Directory.Exists(Path.Combine(home, dir)), dir);
        }

        [Fact]
        public void RepeatRunWithNothingLeftSucceedsQuietly()
        {
            var home = MakeHome();
            Run(home, "civil3d", "false");
            // The second run has nothing left to delete. Run's assertion still requires it to exit
            // rather than hang.
            Run(home, "civil3d", "false");
            Assert.False(Directory.Exists(Path.Combine(home, CivilKey)));
        }
    }
}
