/*
 * Checks the rules beneath the builder's jobs. These are the release-date gate in Program.Main,
 * the rows and companion standards the mapping reader keeps, and the reading of a pay-item file
 * with no project number. The error and edge paths of loading, adding standards and processing are
 * checked too. Shared settings a test changes are put back in finally blocks. The Process helper
 * loads the test pay-item file into a new MainForm, checks the first bridge and runs Process with
 * or without the crosswalk. It returns a function that reads the message box text afterwards, so
 * each processing test only arranges the server and checks the results.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ClosedXML.Excel;
using Xunit;

namespace StructuresPayItemStandardBuilder.Tests
{
    /// <summary>The rules, branches and error paths the jobs rest on.</summary>
    public class RuleTests
    {
        [Fact]
        public void TheReleaseDateCheckRefusesToOpenMainFormBeforeTheDate()
        {
            // The setting is shared, so its old value is kept and restored in finally; a date 30
            // days ahead makes Main refuse.
            var before = AppSettings.Default["ReleaseDate"];
            AppSettings.Default["ReleaseDate"] = DateTime.Now.AddDays(30);
            try
            {
                var seen = new List<string>();
                Func<string> notice = null;
                Ui.Run(() =>
                {
                    // AnswerMessageBox returns a reader for the text of the box it answers, called
                    // after Ui.Run.
                    notice = Ui.AnswerMessageBox();
                    Ui.WhenOpen(f => f is MainForm, f => { seen.Add("MainForm"); f.Close(); });
                    var program = typeof(MainForm).Assembly.GetType("StructuresPayItemStandardBuilder.Program");
                    program.GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null);
                });
                Assert.StartsWith("Online standards will not be available until", notice());
                // The hook never saw MainForm, so Main stopped at the notice.
                Assert.Empty(seen);
            }
            finally
            {
                AppSettings.Default["ReleaseDate"] = before;
            }
        }

        [Fact]
        public void TheMappingReaderTakesRowsUpToTheFirstBlankOneWithTheirCompanionsAndLeavesDeletedOnesOut()
        {
            var file = Path.Combine(Data.TempDir(), "map.xlsx");
            using (var wb = new XLWorkbook())
            {
                var ws = wb.AddWorksheet("map");
                // Each row is a pay item and a second column, then triples of standard, legacy
                // number and description; the first triple is the row's standard and the others
                // are its companions.
                string[][] rows =
                {
                    new[] { "Pay Item", "", "Standard", "Legacy", "Description" },
                    new[] { "0100-001-001", "d", "S-1", "11", "One", "S-2", "12", "Two", "", "13", "Not read", "S-9", "19", "Past the gap" },
                    new[] { "0100-001-002", "d", "S-3", "13", "Three", "DELETED", "14", "Gone", "S-5", "15", "Five" },
                    new[] { "0100-001-003", "d", "S-6", "16", "DELETE this one", "S-7", "17", "Seven" },
                    new[] { "", "d", "S-8", "18", "No pay item" },
                    new[] { "0100-001-001", "d", "S-1", "11", "One" },
                    new string[0],
                    new[] { "0100-001-004", "d", "S-10", "20", "After the blank row" },
                };
                for (int r = 0; r < rows.Length; r++)
                    for (int c = 0; c < rows[r].Length; c++)
                        ws.Cell(r + 1, c + 1).SetValue(rows[r][c]);
                wb.SaveAs(file);
            }
            var numbers = new List<string>();
            var standards = StructuresStandard.readStandardsFile(file, numbers);

            // Row 2 gives S-1 with companion S-2 and stops at the empty number, so S-9 is never
            // read. Row 3 gives S-3, and row 4 is dropped because its description holds "DELETE".
            // Row 5 has no pay item, and row 6 repeats S-1. The blank row 7 ends reading, so row 8
            // is skipped.
            Assert.Equal(new[] { "S-1", "S-3", "S-1" }, standards.Select(s => s.standardNumber));
            var first = standards[0];
            Assert.Equal(new[] { "S-2" }, first.goesWithStandards.Select(s => s.standardNumber));
            Assert.Equal("12", first.goesWithStandards[0].legacyStandardNumber);
            // Companions carry their legacy number but an empty pay item.
            Assert.Equal("", first.goesWithStandards[0].standardPayItem);
            // A companion whose number holds "delete" ends the row's companions.
            Assert.Empty(standards[1].goesWithStandards);
            // Each "standard: description" appears once: the repeated S-1 and pay-item-less S-8
            // are listed, while S-5, S-6 and S-7 are not.
            Assert.Equal(new[] { "S-1: One", "S-2: Two", "S-3: Three", "S-8: No pay item" }, numbers);
        }

        [Fact]
        public void APayItemFileWithoutAProjectNumberSaysSo()
        {
            var file = Path.Combine(Data.TempDir(), "p.xml");
            // The header holds no project number element, and the item number is written with a
            // leading space.
            File.WriteAllText(file, "<Proposal><HeaderInfo><Name>x</Name></HeaderInfo>" +
                "<ProposalSectionsItems><EIITEM> 0400-001-001</EIITEM><IDESCR>d</IDESCR></ProposalSectionsItems></Proposal>");
            string project = null;
            var items = PayItem.readPayItemFile(file, ref project);
            Assert.Equal("Project ID not found", project);
            // Item numbers are kept as written, so this one matches no mapping row.
            var merged = PayItem.mergeStandardsIntoPayItems(items, new List<StructuresStandard> { new StructuresStandard("0400-001-001", "S-1", "1", "d") });
            Assert.Empty(merged.Single().standardsList);
        }

        [Fact]
        public void LoadingAnotherFileOverATreeAsksFirstAndCancelKeepsTheTree()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    AppSettings.PointAt(server);
                    var form = new MainForm("");
                    form.Show();
                    Ui.AnswerOpenFileDialog(Data.PayItemFile(dir));
                    Ui.Click(form, "buttonPayItemFile_Click");
                    var tree = Ui.Get<TreeView>(form, "triStateTreeView");
                    // A check is set so the reload has a selection to lose.
                    tree.Nodes[0].Checked = true;

                    string question = null;
                    // The caption is recorded and Cancel returned, which must leave the three
                    // bridges and the check as they were.
                    Ui.WhenOpen(f => f.GetType().FullName.Contains("MessageBox"), f => { question = f.Text; f.DialogResult = DialogResult.Cancel; });
                    Ui.Click(form, "buttonPayItemFile_Click");
                    Assert.Equal("Reset Selections", question);
                    Assert.Equal(3, tree.Nodes.Count);
                    Assert.True(tree.Nodes[0].Checked);
                });
            }
        }

        [Fact]
        public void AddingStandardsTwiceToABridgeKeepsOneUserPayItemAndOneNodePerStandard()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    AppSettings.PointAt(server);
                    var form = new MainForm("");
                    form.Show();
                    Ui.AnswerOpenFileDialog(Data.PayItemFile(dir));
                    Ui.Click(form, "buttonPayItemFile_Click");
                    var tree = Ui.Get<TreeView>(form, "triStateTreeView");
                    // The second round picks B20-201 again plus B20-202, this time through the
                    // context menu handler.
                    foreach (var picks in new[] { new[] { "B20-201: Cast-in-Place Deck Details" }, new[] { "B20-201: Cast-in-Place Deck Details", "B20-202: Deck Joint Details" } })
                    {
                        tree.SelectedNode = tree.Nodes[0];
                        Ui.WhenOpen(f => f is FormAddStandard, f =>
                        {
                            var add = (FormAddStandard)f;
                            foreach (var pick in picks)
                                add.listBoxAddStandard.SetSelected(add.listBoxAddStandard.Items.IndexOf(pick), true);
                            ((Button)f.AcceptButton).PerformClick();
                        });
                        Ui.Click(form, "addStandardToolStripMenuItem_Click");
                    }
                    var custom = tree.Nodes[0].Nodes.Cast<TreeNode>().Where(n => n.Text.StartsWith("User Added Standards")).Single();
                    Assert.Equal(new[] { "B20-201: Cast-in-Place Deck Details: User added standard", "B20-202: Deck Joint Details: User added standard" },
                        custom.Nodes.Cast<TreeNode>().Select(n => n.Text));
                    var user = Ui.Get<SortedDictionary<string, List<PayItem>>>(form, "bridgeList")["B-0101"].Single(p => p.payItemNumber == "User Added Standards");
                    // The tree shows one node per standard, but the pay item's list holds all
                    // three picks, B20-201 twice.
                    Assert.Equal(3, user.standardsList.Count);
                });
            }
        }

        [Fact]
        public void ProcessWithNothingCheckedSaysSoAndWritesNothing()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                var output = Data.TempDir();
                Func<string> message = null;
                Ui.Run(() =>
                {
                    AppSettings.PointAt(server);
                    var form = new MainForm("");
                    form.Show();
                    Ui.AnswerOpenFileDialog(Data.PayItemFile(dir));
                    Ui.Click(form, "buttonPayItemFile_Click");
                    Ui.Get<TextBox>(form, "textBoxPDFFilename").Text = output;
                    message = Ui.AnswerMessageBox();
                    Ui.Click(form, "buttonProcess_Click");
                });
                Assert.Equal("No standards are selected to be included in project", message());
                // With nothing checked, no request is made and no file is written.
                Assert.Empty(server.Requests);
                Assert.Empty(Directory.GetFiles(output));
            }
        }

        [Fact]
        public void ProcessNamesTheStandardsItCouldNotDownloadAndMergesTheRest()
        {
            using (var server = new StandardsServer())
            {
                var output = Data.TempDir();
                Data.ServeStandards(server);
                // Registering null content for a path makes its download fail.
                server.Add(Data.Fy2022Folder + "B40-401.pdf", null);
                var message = Process(server, Data.TempDir(), output, false);
                // The message gives the full URL of each failed download on its own line.
                Assert.Equal("The following files could not be downloaded: \n" + server.BaseUrl + Data.Fy2022Folder + "B40-401.pdf\n", message());
                Assert.DoesNotContain(Data.CrosswalkPath, server.Requests);
                // The PDF lacks B40-401's page, but the list below still names it.
                Assert.Equal(new double[] { 101, 101, 102 }, Data.PageWidths(Path.Combine(output, "B-0101.pdf")));
                // Without the crosswalk the list names the standards as the tree shows them.
                Assert.Equal(new[]
                {
                    "B10-101: Concrete Substructure Details",
                    "B10-102: Substructure Reinforcing Details",
                    "B40-401: Prestressed Concrete Pile Details",
                }, File.ReadAllLines(Path.Combine(output, "B-0101.txt")));
            }
        }

        /// <summary>
        /// Checks only the first bridge, runs Process and returns the message reader; the progress
        /// bar must be hidden again once Process returns.
        /// </summary>
        static Func<string> Process(StandardsServer server, string dir, string output, bool crosswalk)
        {
            Func<string> message = null;
            Ui.Run(() =>
            {
                AppSettings.PointAt(server);
                var form = new MainForm("");
                form.Show();
                Ui.AnswerOpenFileDialog(Data.PayItemFile(dir));
                Ui.Click(form, "buttonPayItemFile_Click");
                Ui.Get<TreeView>(form, "triStateTreeView").Nodes[0].Checked = true;
                Ui.Get<TextBox>(form, "textBoxPDFFilename").Text = output;
                Ui.Get<CheckBox>(form, "checkBoxIncludeCrosswalk").Checked = crosswalk;
                message = Ui.AnswerMessageBox();
                Ui.Click(form, "buttonProcess_Click");
                Assert.False(Ui.Get<ProgressBar>(form, "progressBar1").Visible);
            });
            return message;
        }

        [Fact]
        public void ProcessAppendsTheBackPdfGivenAsAWebAddressToEachBridgePdf()
        {
            using (var server = new StandardsServer())
            {
                var output = Data.TempDir();
                Data.ServeStandards(server);
                server.Add("/docs/back.pdf", Data.Pdf(777));
                // A back-PDF setting holding a web address is downloaded like the standards; the
                // original value is restored in finally.
                AppSettings.Set("autoIncludeBackPDFFilename", server.BaseUrl + "/docs/back.pdf");
                try
                {
                    var message = Process(server, Data.TempDir(), output, false);
                    Assert.Null(message());
                    // No message box appeared, and the back page (777) ends the bridge PDF.
                    Assert.Equal(new double[] { 101, 101, 102, 401, 777 }, Data.PageWidths(Path.Combine(output, "B-0101.pdf")));
                }
                finally
                {
                    AppSettings.Set("autoIncludeBackPDFFilename", AppSettings.Original("autoIncludeBackPDFFilename"));
                }
            }
        }

        [Fact]
        public void ProcessLeavesOutACrosswalkThatCouldNotBeDownloaded()
        {
            using (var server = new StandardsServer())
            {
                var output = Data.TempDir();
                Data.ServeStandards(server);
                server.Add(Data.CrosswalkPath, null);
                var message = Process(server, Data.TempDir(), output, true);
                Assert.StartsWith("The following files could not be downloaded: \n" + server.BaseUrl + Data.CrosswalkPath + "\n", message());
                // The bridge PDF then starts with the first standard, with no crosswalk page.
                Assert.Equal(new double[] { 101, 101, 102, 401 }, Data.PageWidths(Path.Combine(output, "B-0101.pdf")));
            }
        }

        [Fact]
        public void ProcessIntoAFolderThatIsGoneSaysTheFilesCouldNotBeGenerated()
        {
            using (var server = new StandardsServer())
            {
                Data.ServeStandards(server);
                // The output folder lies inside a fresh temp folder and is never created.
                var message = Process(server, Data.TempDir(), Path.Combine(Data.TempDir(), "gone"), false);
                Assert.StartsWith("Unable to generate PDF files: \n", message());
            }
        }

        [Fact]
        public void ProcessSaysSoWhenADownloadedStandardIsNoPdf()
        {
            using (var server = new StandardsServer())
            {
                var output = Data.TempDir();
                Data.ServeStandards(server);
                // The served bytes are not a PDF, so that standard cannot be merged and the bridge
                // PDF is reported as not completely generated.
                server.Add(Data.Fy2022Folder + "B40-401.pdf", System.Text.Encoding.ASCII.GetBytes("not a pdf"));
                var message = Process(server, Data.TempDir(), output, false);
                Assert.Equal("One or more bridge PDF files could not be completely generated", message());
            }
        }
    }
}
