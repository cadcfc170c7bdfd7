/*
 * Runs the profile updater executable under Mono on a temp install folder holding two profile
 * files with the same content, and checks which file it rewrites. The platform argument picks the
 * file: exactly Civil3D rewrites the C3D profile, and anything else, even a difference in case,
 * rewrites the Acad one. A missing profile makes the process exit non-zero without creating the
 * file.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace UpdatePELTELINProfile.Tests
{
    /// <summary>Runs UpdatePELTELINProfile.exe on an install folder made for the test.</summary>
    public class UpdatePELTELINProfileTests
    {
        /// <summary>
        /// Profile text as stored in a .arg file, with each path backslash doubled.
        /// </summary>
        const string Original = "\"ACAD\"=\"c:\\\\peltelin2026.c3d\\\\Support;C:\\\\PELTELIN2026.C3D\\\\Fonts\"";

        static string MakeInstall()
        {
            var install = Path.Combine(Path.GetTempPath(), "profile-" + Guid.NewGuid().ToString("N"), "Tools");
            Directory.CreateDirectory(Path.Combine(install, "Support", "Profiles"));
            File.WriteAllText(Path.Combine(install, "Support", "Profiles", "PELTELIN2026C3D.arg"), Original);
            File.WriteAllText(Path.Combine(install, "Support", "Profiles", "PELTELIN2026Acad.arg"), Original);
            return install;
        }

        static int Run(params string[] args)
        {
            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdatePELTELINProfile.exe");
            // Each argument is wrapped in quotes, so paths with spaces stay one argument.
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" \"" + string.Join("\" \"", args) + "\"")
            { UseShellExecute = false, RedirectStandardError = true };
            // MONO_IOMAP=all lets Mono match file paths regardless of case or backslashes.
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(info))
            {
                // Standard error is drained before waiting, so a full pipe cannot block the child;
                // the wait is capped at 60 seconds.
                p.StandardError.ReadToEnd();
                Assert.True(p.WaitForExit(60000));
                return p.ExitCode;
            }
        }

        static string Read(string install, string name) => File.ReadAllText(Path.Combine(install, "Support", "Profiles", name));

        [Fact]
        public void Civil3DRewritesTheCivilProfileWithTheInstallFolder()
        {
            var install = MakeInstall();
            Assert.Equal(0, Run(install, "Civil3D"));
            // The expected path has its backslashes doubled and is upper-cased; a Unix temp path
            // has no backslashes, so only the case changes.
            var expected = install.Replace("\\", "\\\\").ToUpper();
            Assert.Equal("\"ACAD\"=\"" + expected + "\\\\Support;" + expected + "\\\\Fonts\"", Read(install, "PELTELIN2026C3D.arg"));
            Assert.Equal(Original, Read(install, "PELTELIN2026Acad.arg"));
        }

        [Fact]
        public void AnyOtherPlatformRewritesThePlainProfile()
        {
            var install = MakeInstall();
            // Lower-case civil3d does not match Civil3D, so only the plain profile is rewritten.
            Assert.Equal(0, Run(install, "civil3d"));
            Assert.Equal(Original, Read(install, "PELTELIN2026C3D.arg"));
            Assert.DoesNotContain("2026.c3d", Read(install, "PELTELIN2026Acad.arg").ToLower());
        }

        [Fact]
        public void AMissingProfileFileFailsAndWritesNothing()
        {
            var install = MakeInstall();
            File.Delete(Path.Combine(install, "Support", "Profiles", "PELTELIN2026Acad.arg"));
            Assert.NotEqual(0, Run(install, "Acad"));
            Assert.False(File.Exists(Path.Combine(install, "Support", "Profiles", "PELTELIN2026Acad.arg")));
        }
    }
}
