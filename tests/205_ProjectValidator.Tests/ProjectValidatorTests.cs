/*
 * Drives the project validator's window end to end against a throwaway project folder in the temp
 * directory. Most tests build design files and a QC project report, open the folder through the
 * form's Open menu, and read the tree, grid, status label or written HTML report back through
 * reflection. OnUiThread runs the form on an STA thread of its own, with a timer that fills in the
 * folder dialog and records and closes every other dialog, so no modal window blocks a test. The
 * form's static selectedFolderPath carries the opened folder into RunProjectReport, so opening
 * must come first.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using PELTELIN.CADD.Common;
using ProjectValidator;
using QCReport;
using Xunit;

namespace ProjectValidator.Tests
{
    // ProjectValidatorForm keeps its folder and results in static fields, so these tests run one at a time
    // (one class), each on a UI thread of its own.
    public class ProjectValidatorTests : IDisposable
    {
        /// <summary>
        /// Covers instance and static, public and non-public members, so Field and the static
        /// selectedFolderPath lookup both find private designer controls and static fields.
        /// </summary>
        private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
        /// <summary>
        /// The GUID makes the folder unique for each test instance, so tests never see each other's
        /// files.
        /// </summary>
        private readonly string root = Path.Combine(Path.GetTempPath(), "pv_" + Guid.NewGuid().ToString("N"));
        private readonly string project;

        public ProjectValidatorTests()
        {
            // The tree's root text and the report heading are asserted against this folder name.
            project = Path.Combine(root, "P12345");
            Directory.CreateDirectory(project);
        }

        /// <summary>
        /// Cleanup errors, such as a handle still open on a file, are swallowed so they cannot fail
        /// a finished test.
        /// </summary>
        public void Dispose() { try { Directory.Delete(root, true); } catch { } }

        private string Write(string relative, string text)
        {
            string path = Path.Combine(project, relative);
            // Missing parent folders are created first, so a path such as roadway/plan.dgn can be
            // written in one call.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, text);
            return path;
        }

        private static QCReportItem Item(string windowsPath, string status, string compliance, string hash)
        {
            // Each value carries the same label prefix as a line of the report file. The paths
            // name a root other than the temp folder, yet the tests expect each item to be matched
            // to the file under P12345.
            return new QCReportItem("Filename: " + windowsPath, "QC Status: " + status, "Compliance: " + compliance,
                "Rule: roadway.rules", "Last Modified by: tester", "Last Modified date: 3/7/2024 9:05:02 PM", "SHA Hashcode: " + hash);
        }

        // A QC project report as the report generator writes it (hash on its first line).
        private string WriteReport(string relative, params QCReportItem[] items)
        {
            var report = new QCReportFile
            {
                _StatusHeader = "PELTELIN QCInspector Status Report",
                _ReportDate = "Report Date: 3/8/2024",
                _ReportUser = "Report Run By: tester",
                _QCItems = items.ToList()
            };
            string path = Path.Combine(project, relative);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            // WriteQCReportFile returns false when it writes nothing, for example when the list
            // has no items, so a failed write stops the test here.
            Assert.True(report.WriteQCReportFile(path));
            return path;
        }

        // A project: plan.dgn (checked and unchanged), xs.dgn (changed since its check), low.dgn
        // (compliance under 90%), gone.dgn (in the report, not on disk), new.dgn (on disk, not in
        // the report), a note and ProjectProperties.xml in _meta_info.
        private void MakeProject()
        {
            string plan = Write(@"roadway/plan.dgn", "plan");
            string xs = Write(@"roadway/xs.dgn", "cross sections");
            string low = Write(@"drainage/low.dgn", "low");
            Write(@"drainage/new.dgn", "new");
            Write(@"roadway/notes.txt", "notes");
            Write(@"_meta_info/ProjectProperties.xml", "<ProjectProperties/>");
            // Hashes are taken from the content as it is now. gone.dgn has no file, so it gets a
            // placeholder hash.
            WriteReport(@"_meta_info/QCProjectReport.txt",
                Item(@"C:\Projects\P12345\roadway\plan.dgn", "Passed", "95%", Utilities.GetFormattedSHA1HashCode(plan)),
                Item(@"C:\Projects\P12345\roadway\xs.dgn", "Passed", "97%", Utilities.GetFormattedSHA1HashCode(xs)),
                Item(@"C:\Projects\P12345\drainage\low.dgn", "Failed (<90%)", "72%", Utilities.GetFormattedSHA1HashCode(low)),
                Item(@"C:\Projects\P12345\drainage\gone.dgn", "Passed", "99%", "00"));
            // Rewriting xs.dgn after its hash was recorded makes the report's hash stale, so the
            // file must be judged as changed.
            File.WriteAllText(xs, "cross sections, changed");
        }

        // Runs body on a thread of its own with a timer that answers the Open dialog with the
        // folder (when given) and closes every other dialog, writing down its text.
        private static List<string> OnUiThread(string typedFolder, Action<ProjectValidatorForm> body)
        {
            // Filled by the timer on the UI thread and read only after that thread has been
            // joined.
            var dialogs = new List<string>();
            Exception failure = null;
            // Anything thrown on the UI thread is captured and rethrown after Join, because an
            // exception on another thread would not fail the test.
            var t = new Thread(() =>
            {
                try
                {
                    using (var form = new ProjectValidatorForm())
                    using (var timer = new System.Windows.Forms.Timer { Interval = 100 })
                    {
                        // A Windows Forms timer ticks through the message loop, and a modal
                        // dialog's loop pumps it too, so the timer can answer dialogs opened by a
                        // synchronous PerformClick.
                        timer.Tick += (s, e) =>
                        {
                            foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
                            {
                                if (f == form || !f.Visible) continue;
                                // Types the folder into the dialog's only text box and presses
                                // Open. A null typedFolder leaves this dialog to be recorded and
                                // closed like the others.
                                if (f is OpenProjectByURL && typedFolder != null)
                                {
                                    f.Controls.OfType<TextBox>().Single().Text = typedFolder;
                                    f.Controls.OfType<Button>().Single(b => b.Text == "Open").PerformClick();
                                }
                                else
                                {
                                    // String fields are read along with control texts, so message
                                    // text that a dialog keeps in a field is captured as well.
                                    // Each entry becomes "title | text | text".
                                    var texts = f.Controls.Cast<Control>().Select(c => c.Text)
                                        .Concat(f.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public)
                                            .Where(x => x.FieldType == typeof(string)).Select(x => x.GetValue(f) as string));
                                    dialogs.Add(f.Text + " | " + string.Join(" | ", texts.Where(x => !string.IsNullOrEmpty(x))));
                                    f.Close();
                                }
                            }
                        };
                        timer.Start();
                        form.Show();
                        // The body runs synchronously on the UI thread. The form and the timer are
                        // disposed when it returns.
                        body(form);
                    }
                }
                catch (Exception e) { failure = e; }
            });
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            // The wait is capped at 60 seconds, so a dialog the timer cannot close fails the test
            // instead of hanging it.
            Assert.True(t.Join(60000), "the form did not finish");
            if (failure != null) throw new Exception("run failed", failure);
            return dialogs;
        }

        private static T Field<T>(object o, string name)
        {
            // The field is looked up on ProjectValidatorForm's type whatever o is. Pass null for o
            // when the field is static.
            return (T)typeof(ProjectValidatorForm).GetField(name, Any).GetValue(o);
        }

        /// <summary>
        /// A depth-first, pre-order walk, so every folder node comes before its children.
        /// </summary>
        private static IEnumerable<TreeNode> All(TreeNodeCollection nodes)
        {
            foreach (TreeNode n in nodes)
            {
                yield return n;
                foreach (TreeNode c in All(n.Nodes)) yield return c;
            }
        }

        [Fact]
        public void ProjectOpen_VerifiesTheReportAndJudgesEveryFile()
        {
            MakeProject();
            TreeView tree = null;
            Dictionary<string, string[]> rows = null;
            string status = null;
            var dialogs = OnUiThread(project, form =>
            {
                Field<ToolStripMenuItem>(form, "openToolStripMenuItem").PerformClick();
                tree = Field<TreeView>(form, "treeView1");
                rows = Field<DataGridView>(form, "dataGridView1").Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow)
                    .ToDictionary(r => r.Cells[0].Value.ToString(), r => r.Cells.Cast<DataGridViewCell>().Select(c => c.Value?.ToString()).ToArray());
                status = Field<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text;
            });

            Assert.Empty(dialogs);
            // Node names are folder-relative paths ending in a backslash. ToDictionary also throws
            // if two nodes share a name.
            var nodes = All(tree.Nodes).ToDictionary(n => n.Name, n => n);
            Assert.Equal("P12345", tree.Nodes[0].Text);
            Assert.Equal(Color.Green, nodes[@"P12345\roadway\plan.dgn\"].ForeColor);
            Assert.Equal(Color.Red, nodes[@"P12345\roadway\xs.dgn\"].ForeColor);
            Assert.Equal(Color.Red, nodes[@"P12345\drainage\low.dgn\"].ForeColor);
            Assert.Equal(Color.Red, nodes[@"P12345\drainage\gone.dgn\"].ForeColor);
            Assert.Equal(Color.Red, nodes[@"P12345\drainage\new.dgn\"].ForeColor);
            // A text file is not judged and stays black. ProjectProperties.xml turns green when it
            // is present.
            Assert.Equal(Color.Black, nodes[@"P12345\roadway\notes.txt\"].ForeColor);
            Assert.Equal(Color.Green, nodes[@"P12345\_meta_info\ProjectProperties.xml\"].ForeColor);
            // The roadway folder turns red because xs.dgn, a file inside it, is red.
            Assert.Equal(Color.Red, nodes[@"P12345\roadway\"].ForeColor);

            // Grid columns: 0 is the file name, 2 is the result and 3 is the message for a file
            // that fails.
            Assert.Equal("Pass", rows["plan.dgn"][2]);
            Assert.Equal("File content does not match content from Project QC Report.", rows["xs.dgn"][3]);
            Assert.Equal("<90% per Northwind CADD Rule Tables.  See CADD Manual.", rows["low.dgn"][3]);
            Assert.Equal("Exists in a QC report but doesn't exist in the project.", rows["gone.dgn"][3]);
            Assert.Equal("Doesn't exist in a QC report but exists in the project folder.", rows["new.dgn"][3]);
            Assert.EndsWith("files found.", status);
        }

        [Fact]
        public void CreateReport_WritesTheValidatorReportIntoMetaInfo()
        {
            MakeProject();
            OnUiThread(project, form =>
            {
                Field<ToolStripMenuItem>(form, "openToolStripMenuItem").PerformClick();
                // Runs after the open, which sets the static project folder the report is written
                // into.
                form.RunProjectReport(new string[0]);
            });

            string html = File.ReadAllText(Path.Combine(project, "_meta_info", "ProjectValidatorReport.html"));
            Assert.Contains("<h2>Project P12345 Validation Report</h2>", html);
            // Five design files: plan, xs, low and new on disk, plus gone from the report. Four
            // have issues; only plan.dgn has none.
            Assert.Contains("Total Design Files in Project: 5", html);
            Assert.Contains("Design Files with Issues (4)", html);
            Assert.Contains("Design Files with No Issues (1)", html);
            // The three are the only files on disk that are not .dgn: notes.txt,
            // ProjectProperties.xml and QCProjectReport.txt.
            Assert.Contains("Non-Design Files in Project (3)", html);
            Assert.Contains("ProjectProperties(1)", html);
        }

        [Fact]
        public void ReportEditedAfterItWasWritten_IsRefused()
        {
            MakeProject();
            string report = Path.Combine(project, "_meta_info", "QCProjectReport.txt");
            // The report text changes but the hash it stores does not, so the check must fail.
            File.WriteAllText(report, File.ReadAllText(report).Replace("Compliance: 72%", "Compliance: 92%"));
            TreeView tree = null;

            var dialogs = OnUiThread(project, form =>
            {
                Field<ToolStripMenuItem>(form, "openToolStripMenuItem").PerformClick();
                tree = Field<TreeView>(form, "treeView1");
            });

            Assert.Contains(dialogs, d => d.Contains("has been modified from its original state"));
            // With the only report refused, no report is left to judge against and the tree stays
            // empty.
            Assert.Contains(dialogs, d => d.Contains("No Project Report files found."));
            Assert.Empty(tree.Nodes);
        }

        [Fact]
        public void LaterCheckOfTheSameFileWins_AndMissingProjectPropertiesIsReported()
        {
            string plan = Write(@"roadway/plan.dgn", "plan");
            string hash = Utilities.GetFormattedSHA1HashCode(plan);
            // The first report marks plan.dgn failed at 9:05. A second report, elsewhere and under
            // another name, passes it at 10:05, and the later check must decide the result.
            WriteReport(@"_meta_info/QCProjectReport.txt", Item(@"C:\Projects\P12345\roadway\plan.dgn", "Failed (Invalid Filename)", "95%", hash));
            var later = Item(@"C:\Projects\P12345\roadway\plan.dgn", "Passed", "95%", hash);
            later._LastModifiedDate = "Last Modified date: 3/7/2024 10:05:02 PM";
            WriteReport(@"eng_data/ProjectQCReport2.txt", later);
            // _meta_info exists (CreateDirectory does nothing if it already does) but holds no
            // ProjectProperties.xml, so that file must show red.
            Directory.CreateDirectory(Path.Combine(project, "_meta_info"));
            TreeView tree = null;

            OnUiThread(project, form =>
            {
                Field<ToolStripMenuItem>(form, "openToolStripMenuItem").PerformClick();
                tree = Field<TreeView>(form, "treeView1");
                form.RunProjectReport(new string[0]);
            });

            var nodes = All(tree.Nodes).ToDictionary(n => n.Name, n => n);
            Assert.Equal(Color.Green, nodes[@"P12345\roadway\plan.dgn\"].ForeColor);
            Assert.Equal(Color.Red, nodes[@"P12345\_meta_info\ProjectProperties.xml\"].ForeColor);
            string html = File.ReadAllText(Path.Combine(project, "_meta_info", "ProjectValidatorReport.html"));
            Assert.Contains("Design Files with No Issues (1)", html);
        }

        [Fact]
        public void CreateReport_WithoutAProjectOrMetaInfo_SaysSo()
        {
            // Clears the static folder, so a folder left by an earlier test cannot count as an
            // open project.
            typeof(ProjectValidatorForm).GetField("selectedFolderPath", Any).SetValue(null, null);
            var dialogs = OnUiThread(null, form => form.RunProjectReport(new string[0]));
            Assert.Contains(dialogs, d => d.Contains("You must open a project first."));

            // The fresh project folder has no _meta_info, so it must be turned down as a project
            // directory.
            typeof(ProjectValidatorForm).GetField("selectedFolderPath", Any).SetValue(null, project);
            dialogs = OnUiThread(null, form => form.RunProjectReport(new string[0]));
            Assert.Contains(dialogs, d => d.Contains("Not a valid project directory."));
        }
    }
}
