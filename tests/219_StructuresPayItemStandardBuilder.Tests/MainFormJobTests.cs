/*
 * Runs each job of the pay-item standards builder through its real entry points. These are
 * Program.Main called by reflection, or a MainForm opened on the mapping workbook beside the tests
 * and pointed by AppSettings at a local StandardsServer. Answers to dialogs and forms are queued
 * with the Ui helpers before a click, since the handlers open them while the click runs; private
 * handlers are then invoked and private fields read by name. A loaded tree holds bridges at level
 * 0, pay items at level 1 and standards at level 2. State images read 0 for unchecked, 1 for
 * checked and 2 for partly checked, as the check-state test traces.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace StructuresPayItemStandardBuilder.Tests
{
    /// <summary>One test a job, through the program's start and MainForm's own handlers.</summary>
    public class MainFormJobTests
    {
        /// <summary>
        /// AppSettings must point at the server before MainForm is built, because the download
        /// addresses the tests read back start with server.BaseUrl; DoEvents lets messages queued
        /// by Show run before the test touches the form.
        /// </summary>
        static MainForm Open(StandardsServer server)
        {
            AppSettings.PointAt(server);
            var form = new MainForm(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StructuresPayItemToStandardReferences.xlsx"));
            form.Show();
            Application.DoEvents();
            return form;
        }

        /// <summary>
        /// The open-file answer is queued first because the click handler shows its dialog and
        /// waits for it.
        /// </summary>
        static MainForm OpenAndLoad(StandardsServer server, string dir)
        {
            var form = Open(server);
            Ui.AnswerOpenFileDialog(Data.PayItemFile(dir));
            Ui.Click(form, "buttonPayItemFile_Click");
            return form;
        }

        static TreeView Tree(MainForm form)
        {
            return Ui.Get<TreeView>(form, "triStateTreeView");
        }

        static string[] Texts(TreeNodeCollection nodes)
        {
            return nodes.Cast<TreeNode>().Select(n => n.Text).ToArray();
        }

        static IEnumerable<TreeNode> Standards(TreeView tree)
        {
            // Level 2 is the depth of standard nodes under bridge and pay item.
            return Ui.AllNodes(tree.Nodes).Where(n => n.Level == 2);
        }

        [Fact]
        public void MainPassesTheReleaseDateCheckAndOpensMainFormOnTheYearsMappingWorkbook()
        {
            using (var server = new StandardsServer())
            {
                AppSettings.PointAt(server);
                string opened = null;
                List<string> mapping = null;
                Ui.Run(() =>
                {
                    // The hook sees each form the program opens: message boxes are dismissed with
                    // OK, while MainForm has its mapping list read and is closed so Main can
                    // return.
                    Ui.WhenOpen(f => f is MainForm || f.GetType().FullName.Contains("MessageBox"), f =>
                    {
                        // opened keeps the name of the last form seen, so a message box opening
                        // after MainForm would fail the check below.
                        opened = f.GetType().Name;
                        if (f is MainForm)
                        {
                            mapping = Ui.Get<List<string>>(f, "standardNumberDescriptionList");
                            f.Close();
                        }
                        else
                            f.DialogResult = DialogResult.OK;
                    });
                    var program = typeof(MainForm).Assembly.GetType("StructuresPayItemStandardBuilder.Program");
                    // Main is static and non-public, hence the binding flags; it is called here
                    // with no arguments.
                    program.GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null);
                });
                Assert.Equal("MainForm", opened);
                // The mapping list holds "number: description" strings taken from the workbook.
                Assert.Contains("B10-101: Concrete Substructure Details", mapping);
                Assert.Contains("B20-203: Deck Drain Details", mapping);
            }
        }

        [Fact]
        public void LoadingAPayItemFileBuildsTheTreeOfBridgesPayItemsAndStandards()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    var form = OpenAndLoad(server, dir);
                    var tree = Tree(form);
                    Assert.Equal("Project ID: PCN-4711", Ui.Get<Label>(form, "lblActiveProject").Text);
                    Assert.Equal(new[] { "BRIDGE: B-0101", "BRIDGE: B-0202", "BRIDGE: No Bridge ID Specified" }, Texts(tree.Nodes));
                    // Pay items without a standard stay out of the tree; descriptions are trimmed at the end.
                    Assert.Equal(new[] { "0400-001-001: Class II Concrete, Substructure", "0455-034-001: Prestressed Concrete Piling" },
                        Texts(tree.Nodes[0].Nodes));
                    // A standard is followed by the standards that go with it.
                    Assert.Equal(new[] { "B10-101: Concrete Substructure Details", "B10-102: Substructure Reinforcing Details" },
                        Texts(tree.Nodes[0].Nodes[0].Nodes));
                    Assert.Equal(new[] { "B50-501: Bridge Traffic Railing Details", "B50-502: Railing Transition Details" },
                        Texts(tree.Nodes[1].Nodes[0].Nodes));
                    Assert.Equal(new[] { "0521-001-002: Pedestrian Railing, Bridge" }, Texts(tree.Nodes[2].Nodes));
                    // After loading, every node that has children is expanded.
                    Assert.All(Ui.AllNodes(tree.Nodes), n => Assert.True(n.IsExpanded || n.Nodes.Count == 0));
                    // The bridge keeps its item without a standard; the item with neither bridge nor standard is gone.
                    var bridges = Ui.Get<SortedDictionary<string, List<PayItem>>>(form, "bridgeList");
                    Assert.Contains(bridges["B-0101"], p => p.payItemNumber == "0999-001-001");
                    Assert.DoesNotContain(bridges.Values.SelectMany(v => v), p => p.payItemNumber == "0998-001-001");
                });
            }
        }

        [Fact]
        public void TheTreeCarriesCheckStatesUpAndDownAndARightClickOnABridgeOffersAddStandard()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    var form = OpenAndLoad(server, dir);
                    var tree = Tree(form);
                    var bridge = tree.Nodes[0];
                    var piling = bridge.Nodes[1].Nodes[0];
                    Assert.All(Ui.AllNodes(tree.Nodes), n => Assert.True(!n.Checked && n.StateImageIndex == 0, n.Text));
                    // Piling is the only standard under the second pay item, so checking it makes
                    // that pay item fully checked (1) and the bridge partly checked (2), while the
                    // first pay item stays at 0.
                    piling.Checked = true;
                    Assert.Equal(1, bridge.Nodes[1].StateImageIndex);
                    Assert.Equal(2, bridge.StateImageIndex);
                    Assert.Equal(0, bridge.Nodes[0].StateImageIndex);

                    // Checking a pay item pushes the check down to all its standards; with both
                    // pay items now full, the bridge moves from 2 to 1.
                    bridge.Nodes[0].Checked = true;
                    Assert.Equal(1, bridge.StateImageIndex);
                    Assert.All(bridge.Nodes[0].Nodes.Cast<TreeNode>(), n => Assert.True(n.Checked));

                    // Calling the handler directly with the right button on the second bridge
                    // selects that bridge and shows the Add Standard menu.
                    Ui.Call(form, "triStateTreeView_MouseDown", tree,
                        new TreeNodeMouseClickEventArgs(tree.Nodes[1], MouseButtons.Right, 1, 5, 5));
                    Assert.Same(tree.Nodes[1], tree.SelectedNode);
                    Assert.True(Ui.Get<ContextMenuStrip>(form, "contextMenuStripAddStandard").Visible);
                });
            }
        }

        [Fact]
        public void YearAndMonthPickTheStandardsYearTheDownloadsComeFrom()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    var form = Open(server);
                    var label = Ui.Get<Label>(form, "labelStandardsYear");
                    var process = Ui.Get<Button>(form, "buttonProcess");
                    Ui.Get<TextBox>(form, "textBoxPDFFilename").Text = dir;
                    // Years run newest first, so index 0 is 2023 and index 5 is 2018.
                    Assert.Equal(new[] { "2023", "2022", "2021", "2020", "2019", "2018" }, form.comboBoxYear.Items.Cast<string>());

                    // The default: July 2022, fiscal year 2022-23.
                    Assert.Equal("Applicable standards year: FY 2022-23", label.Text);
                    Assert.Equal(server.BaseUrl + Data.Fy2022Folder, Ui.Get<string>(form, "uri1"));
                    Assert.True(process.Enabled);

                    // January to June belong to the fiscal year before.
                    form.comboBoxMonth.SelectedIndex = 2;
                    // The URLs here show the folder takes the year in which the fiscal year ends:
                    // FY 2021-22 reads from .../2022/idx/.
                    Assert.Equal("Applicable standards year: FY 2021-22", label.Text);
                    Assert.Equal(server.BaseUrl + "/sitefinity/docs/default-source/design/standardplans/2022/idx/", Ui.Get<string>(form, "uri1"));

                    // The last year of the list lacks the closing slash in the settings; it is added.
                    form.comboBoxYear.SelectedIndex = 5;
                    // Year 2018 with month index 7 falls in FY 2018-19, which reads from the 2019
                    // folder.
                    form.comboBoxMonth.SelectedIndex = 7;
                    Assert.Equal(server.BaseUrl + "/sitefinity/docs/default-source/design/standardplans/2019/idx/", Ui.Get<string>(form, "uri1"));

                    // From July of the newest year, its standards are not released yet: Process is off.
                    form.comboBoxYear.SelectedIndex = 0;
                    // The month stays at index 7, so 2023 gives FY 2023-24.
                    Assert.Equal("Applicable standards year: FY 2023-24 not released yet", label.Text);
                    Assert.False(process.Enabled);
                });
            }
        }

        [Fact]
        public void AddBridgeAddsAnEmptyBridgeOnceUnderItsNumber()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    var form = OpenAndLoad(server, dir);
                    var tree = Tree(form);
                    // B-0101 already exists, so adding it a second time changes nothing, while
                    // B-0303 is new.
                    foreach (var number in new[] { "B-0303", "B-0101" })
                    {
                        Ui.WhenOpen(f => f is FormAddBridge, f =>
                        {
                            ((FormAddBridge)f).textBoxBridgeNumber.Text = number;
                            ((Button)f.AcceptButton).PerformClick();
                        });
                        Ui.Click(form, "buttonAddBridge_Click");
                    }
                    // The new bridge is appended after the loaded ones rather than sorted in, even
                    // though bridgeList is a sorted dictionary.
                    Assert.Equal(new[] { "BRIDGE: B-0101", "BRIDGE: B-0202", "BRIDGE: No Bridge ID Specified", "BRIDGE: B-0303" }, Texts(tree.Nodes));
                    Assert.Empty(Ui.Get<SortedDictionary<string, List<PayItem>>>(form, "bridgeList")["B-0303"]);
                });
            }
        }

        [Fact]
        public void AddStandardPutsTheChosenStandardsUnderUserAddedStandardsOfTheSelectedBridge()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    var form = OpenAndLoad(server, dir);
                    var tree = Tree(form);
                    // The selected bridge presets the add dialog's bridge box, as presetBridge
                    // records.
                    tree.SelectedNode = tree.Nodes[1];
                    string presetBridge = null;
                    Ui.WhenOpen(f => f is FormAddStandard, f =>
                    {
                        var add = (FormAddStandard)f;
                        presetBridge = add.comboBoxBridge.Text;
                        add.listBoxAddStandard.SelectedItem = "B20-201: Cast-in-Place Deck Details";
                        ((Button)f.AcceptButton).PerformClick();
                    });
                    Ui.Click(form, "btnAddStandard_Click");

                    Assert.Equal("B-0202", presetBridge);
                    // The user node is the bridge's last child; its text ends in a colon and a
                    // space, and each added standard carries a suffix and starts checked.
                    var custom = tree.Nodes[1].Nodes.Cast<TreeNode>().Last();
                    Assert.Equal("User Added Standards: ", custom.Text);
                    Assert.Equal(new[] { "B20-201: Cast-in-Place Deck Details: User added standard" }, Texts(custom.Nodes));
                    Assert.True(custom.Nodes[0].Checked);
                    var items = Ui.Get<SortedDictionary<string, List<PayItem>>>(form, "bridgeList")["B-0202"];
                    // Added standards are held in a pay item named "User Added Standards" in that
                    // bridge's list.
                    Assert.Contains(items, p => p.payItemNumber == "User Added Standards" && p.standardsList.Count == 1);
                });
            }
        }

        [Fact]
        public void SelectAllChecksEveryStandardAndSelectNoneClearsThem()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    var form = OpenAndLoad(server, dir);
                    var tree = Tree(form);
                    Ui.Click(form, "btnSelectAll_Click");
                    // Every node, bridges and pay items included, ends checked with image 1, then
                    // unchecked with image 0.
                    Assert.All(Ui.AllNodes(tree.Nodes), n => Assert.True(n.Checked && n.StateImageIndex == 1, n.Text));
                    Ui.Click(form, "btnSelectNone_Click");
                    Assert.All(Ui.AllNodes(tree.Nodes), n => Assert.True(!n.Checked && n.StateImageIndex == 0, n.Text));
                });
            }
        }

        [Fact]
        public void ShrinkAllLeavesOnlyTheBridgesOpenAndExpandAllOpensEverything()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                Ui.Run(() =>
                {
                    var form = OpenAndLoad(server, dir);
                    var tree = Tree(form);
                    // Shrink keeps the bridges open but collapses every pay item.
                    Ui.Click(form, "btnShrinkAll_Click");
                    Assert.All(tree.Nodes.Cast<TreeNode>(), n => Assert.True(n.IsExpanded));
                    Assert.All(Ui.AllNodes(tree.Nodes).Where(n => n.Level == 1), n => Assert.False(n.IsExpanded));
                    Ui.Click(form, "btnExpandAll_Click");
                    Assert.All(Ui.AllNodes(tree.Nodes).Where(n => n.Nodes.Count > 0), n => Assert.True(n.IsExpanded));
                });
            }
        }

        [Fact]
        public void ProcessDownloadsTheCheckedStandardsAndMergesOnePdfPerBridgeBehindTheCrosswalk()
        {
            using (var server = new StandardsServer())
            {
                var dir = Data.TempDir();
                var output = Data.TempDir();
                // ServeStandards registers the standard and crosswalk PDFs on the server before
                // processing.
                Data.ServeStandards(server);
                Ui.Run(() =>
                {
                    var form = OpenAndLoad(server, dir);
                    var tree = Tree(form);
                    // The whole first bridge is checked, plus only the second standard under the
                    // second bridge's first pay item.
                    tree.Nodes[0].Checked = true;
                    tree.Nodes[1].Nodes[0].Nodes[1].Checked = true;
                    Ui.Get<TextBox>(form, "textBoxPDFFilename").Text = output;
                    Ui.Get<CheckBox>(form, "checkBoxIncludeCrosswalk").Checked = true;
                    Ui.Click(form, "buttonProcess_Click");
                });
                // The request log shows what was fetched: the crosswalk and a checked standard,
                // but not the unchecked B50-501.
                Assert.Contains(Data.CrosswalkPath, server.Requests);
                Assert.Contains(Data.Fy2022Folder + "B40-401.pdf", server.Requests);
                Assert.DoesNotContain(Data.Fy2022Folder + "B50-501.pdf", server.Requests);
                // The third bridge has nothing checked, so it gets no files; each bridge with a
                // check gets one PDF and one text list.
                Assert.Equal(new[] { "B-0101.pdf", "B-0101.txt", "B-0202.pdf", "B-0202.txt" },
                    Directory.GetFiles(output).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal));
                // Crosswalk first, then the bridge's standards in number order (B10-101 has two pages).
                Assert.Equal(new double[] { 999, 101, 101, 102, 401 }, Data.PageWidths(Path.Combine(output, "B-0101.pdf")));
                Assert.Equal(new double[] { 999, 502 }, Data.PageWidths(Path.Combine(output, "B-0202.pdf")));
                // With the crosswalk included, the crosswalk line comes first and each standard
                // line carries a second number in parentheses.
                Assert.Equal(new[]
                {
                    "Crosswalk:         Standard Number Index Crosswalk",
                    "B10-101: (20101) Concrete Substructure Details",
                    "B10-102: (20102) Substructure Reinforcing Details",
                    "B40-401: (20401) Prestressed Concrete Pile Details",
                }, File.ReadAllLines(Path.Combine(output, "B-0101.txt")));
                // The downloads are removed from the temporary folder afterwards.
                Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), "B40-401.pdf")));
            }
        }

        [Fact]
        public void LegendOpensOverMainForm()
        {
            using (var server = new StandardsServer())
            {
                Ui.Run(() =>
                {
                    var form = Open(server);
                    Ui.Click(form, "legendToolStripMenuItem_Click");
                    var legend = Application.OpenForms.OfType<formLegend>().Single();
                    // The legend is owned by MainForm, not shown as a separate top-level window.
                    Assert.Same(form, legend.Owner);
                    Assert.True(legend.Visible);
                });
            }
        }

        [Fact]
        public void ViewHelpOpensTheHelpWindowOnTheHelpSetting()
        {
            using (var server = new StandardsServer())
            {
                Ui.Run(() =>
                {
                    var form = Open(server);
                    Ui.Click(form, "viewHelpToolStripMenuItem_Click");
                    var help = Application.OpenForms.OfType<frmHelp>().Single();
                    Assert.True(help.Visible);
                    Assert.True(help.webBrowser1.Visible);
                });
            }
        }
    }
}
