/*
 * Tests the manager both as a separate program started by a launcher key-in and as a form built
 * from a definitions file. The registry value is written once before any test runs. Each test gets
 * its own workset folder and a reset session. The launch test finds the started process through
 * /proc.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SummaryReportsManager.Tests
{
    /// <summary>The launcher key-in typed into ustation.exe's dispatch, and the manager window it starts.</summary>
    public class SummaryReportsManagerTests : IDisposable
    {
        /// <summary>
        /// Ends in "/" so the process search can append the program's backslash path directly. It
        /// is shared by all tests and deleted after each one, so a test that needs it recreates it.
        /// </summary>
        private static readonly string Organization = Path.Combine(Path.GetTempPath(), "srm-org-" + Guid.NewGuid().ToString("N")) + "/";
        private readonly string dir = Path.Combine(Path.GetTempPath(), "srm-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SummaryReportsManager.exe");

        static SummaryReportsManagerTests()
        {
            // The organisation folder the apps and asset folders hang under, read once from the registry.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN_CONNECT_2026"))
                key.SetValue("PELTELIN_ORGANIZATION_2026", Organization);
        }

        public SummaryReportsManagerTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
            if (Directory.Exists(Organization))
                Directory.Delete(Organization, true);
        }

        /// <summary>
        /// Writes Drainage (sort order 2) with three pay-item elements, one of them empty, then
        /// Signing (sort order 1) with none. The folder is created first because File.WriteAllText
        /// does not create it.
        /// </summary>
        internal static string WriteDefinitions(string path)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path,
                "<SummaryReports>" +
                "<SummaryReport reportName=\"Drainage\" sortOrder=\"2\"><PayItems groupId=\"DR\">" +
                "<PayItemNumber summarized=\"true\">0430175118</PayItemNumber><PayItemNumber summarized=\"false\">0425  1541</PayItemNumber><PayItemNumber/></PayItems>" +
                "<ReportColumns startRow=\"4\" endRow=\"60\"><Column name=\"Qty\" dataColumn=\"Quantity\" width=\"10\" textAlignment=\"Right\" include=\"true\"/></ReportColumns></SummaryReport>" +
                "<SummaryReport reportName=\"Signing\" sortOrder=\"1\"><PayItems groupId=\"SG\"/><ReportColumns startRow=\"4\" endRow=\"60\"/></SummaryReport>" +
                "</SummaryReports>");
            return path;
        }

        /// <summary>The key-in starts the installed SummaryReportsManager.exe with the workset root; it runs and opens its window.</summary>
        [Fact]
        public void LaunchKeyin_StartsTheInstalledProgramWithTheWorksetRoot()
        {
            string apps = Path.Combine(Organization, "PELTELIN", "APPS", "SummaryReportsManager");
            Directory.CreateDirectory(apps);
            File.Copy(AddIn, Path.Combine(apps, "SummaryReportsManager.exe"));
            // The key-in names the program by a backslash path: MONO_IOMAP finds the program in its folder, but the
            // runtime looks for its libraries beside the path's last '/', the organisation folder.
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                File.Copy(file, Path.Combine(Organization, Path.GetFileName(file)), true);

            // Three key-ins in one session: load the program as an add-in, set the workset root to
            // this test's folder, then run the launcher.
            string output = Ustation.Ustation.Run("mdl load \"" + AddIn + "\"", "define _USTN_WORKSETROOT " + dir, "SummaryReportsManager Launch");

            Assert.DoesNotContain("Key-in failed", output);
            int pid = 0;
            // Polls every 100 ms, up to 100 times (about 10 s); pid stays 0 if no matching process
            // appears.
            for (int i = 0; i < 100 && pid == 0; i++)
            {
                Thread.Sleep(100);
                pid = ProgramsRunning(Organization + "PELTELIN\\APPS\\SummaryReportsManager\\SummaryReportsManager.exe").FirstOrDefault();
            }
            Assert.NotEqual(0, pid);
            try
            {
                // cmdline separates arguments with NUL characters; the entry after the one ending
                // in the program name is its first argument, which must be the workset root.
                string[] commandLine = File.ReadAllText("/proc/" + pid + "/cmdline").Split('\0');
                Assert.Equal(dir, commandLine.SkipWhile(a => !a.EndsWith("SummaryReportsManager.exe")).ElementAt(1));
                // The pause lets a program that fails soon after starting be seen as exited.
                Thread.Sleep(1500);
                Assert.False(Process.GetProcessById(pid).HasExited);
            }
            finally
            {
                // Killed in finally so the program never outlives the test, even when an assertion
                // fails.
                Process.GetProcessById(pid).Kill();
            }
        }

        private static int[] ProgramsRunning(string exe)
        {
            // Keeps numeric /proc entries whose command line contains exe. A process may end
            // before its file is read, or its file may be unreadable; such entries count as no
            // match.
            return Directory.GetDirectories("/proc").Select(d => Path.GetFileName(d)).Where(n => n.All(char.IsDigit))
                .Where(n => { try { return File.ReadAllText("/proc/" + n + "/cmdline").Contains(exe); } catch (IOException) { return false; } catch (UnauthorizedAccessException) { return false; } })
                .Select(int.Parse).ToArray();
        }

        [Fact]
        public void Form_ListsTheReportsTheDefinitionsFileHolds()
        {
            string definitions = WriteDefinitions(Path.Combine(dir, "SummaryReportDefinitions.xml"));
            using (SummaryReportsManagerForm form = new SummaryReportsManagerForm(dir, definitions))
            {
                // Columns are name, sort order, group id and pay-item count. Drainage shows 2 of
                // its three elements, so the empty one is not counted. It comes before Signing
                // despite the higher sort order, so rows follow file order.
                Assert.Equal(new[] { "Drainage|2|DR|2", "Signing|1|SG|0" },
                    form.listViewReports.Items.Cast<System.Windows.Forms.ListViewItem>()
                        .Select(i => string.Join("|", i.SubItems.Cast<System.Windows.Forms.ListViewItem.ListViewSubItem>().Select(s => s.Text))));
            }
        }

        [Fact]
        public void Form_ListsNothingWithoutADefinitionsFile()
        {
            // A missing definitions file and an empty workset root still build the form, with no
            // rows.
            using (SummaryReportsManagerForm form = new SummaryReportsManagerForm("", Path.Combine(dir, "missing.xml")))
                Assert.Empty(form.listViewReports.Items);
        }
    }
}
