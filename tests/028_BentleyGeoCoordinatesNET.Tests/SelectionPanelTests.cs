/*
 * Drives the coordinate-system picker the way a host shows it: a GCSSelectionPanel docked in a
 * visible form, its private controls reached and their handlers called through ModalDriver. The
 * Search helper types words, picks all-words or any-word mode, presses Find Now and pumps the
 * message loop until the background search ends or ten seconds pass, then returns the sorted
 * result names. Library tests read favorites files, build a second panel on the same form, and
 * check the tree, saved XML and drag and drop. KeepingFormProvider stands in for the host's
 * dialogs, so asking for properties records the rows instead of blocking. Each test has its own
 * folder and favorites path; Dispose closes the form and deletes the folder.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.GeoCoordinatesNET;
using Ustation;
using Xunit;

namespace Bentley.GeoCoordinatesNET.Tests
{
    // A host's form provider that reads the property rows of the dialog it is asked to show instead of showing it.
    public class KeepingFormProvider : DefaultHostFormProvider
    {
        /// <summary>
        /// Stays null until a dialog is asked to be shown.
        /// </summary>
        public string[][] ShownRows;

        /// <summary>
        /// Never shows the form, so a test that opens properties does not block; it reports OK.
        /// </summary>
        public override DialogResult ShowModal(Form form)
        {
            // Single throws unless the form holds exactly one GCSPropertyPane.
            GCSPropertyPane pane = form.Controls.OfType<GCSPropertyPane>().Single();
            // Each row is kept as its label and value text, for comparison with string pairs.
            ShownRows = pane.Grid.Rows.Cast<DataGridViewRow>().Select(r => new[] { (string)r.Cells[0].Value, (string)r.Cells[1].Value }).ToArray();
            return DialogResult.OK;
        }
    }

    // The picker as a host shows it: a GCSSelectionPanel in a form, driven through its controls' handlers.
    public class SelectionPanelTests : IDisposable
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), "028-" + Guid.NewGuid());
        private readonly Form host = new Form();
        private readonly GCSSelectionPanel panel;
        private readonly SearchSelectionControl search;
        private readonly KeepingFormProvider forms = new KeepingFormProvider();

        public SelectionPanelTests()
        {
            Directory.CreateDirectory(folder);
            // The panel gets the per-test favorites path and the recording form provider.
            panel = new GCSSelectionPanel(null, FavoritesFile, host, null, true, true, false, forms, null);
            panel.Dock = DockStyle.Fill;
            host.Controls.Add(panel);
            // Showing the form creates its window handles, which the handlers and the message
            // pumping below need.
            host.Show();
            search = ModalDriver.Field<SearchSelectionControl>(panel, "m_searchSelectionControl");
            // The search page is the one in front, as when the user picks its tab.
            ModalDriver.Field<TabControl>(panel, "m_tabControl").SelectedTab = ModalDriver.Field<TabPage>(panel, "searchPage");
            // Lets the tab change and other posted messages be handled before a test starts.
            Application.DoEvents();
        }

        private string FavoritesFile
        {
            get { return Path.Combine(folder, "favorites.xml"); }
        }

        public void Dispose()
        {
            host.Dispose();
            Directory.Delete(folder, true);
        }

        // Types the words, picks the word mode, presses Find Now and waits for the background search.
        private string[] Search(string words, bool allWords)
        {
            ModalDriver.Field<TextBox>(search, "m_searchTextField").Text = words;
            RadioButton mode = ModalDriver.Field<RadioButton>(search, allWords ? "m_allWordsButton" : "m_anyWordButton");
            mode.Checked = true;
            // Setting Checked is not a click, so the click handler is called by hand.
            ModalDriver.Call(search, "RadioButtonClicked", mode, EventArgs.Empty);
            BackgroundWorker worker = ModalDriver.Field<BackgroundWorker>(search, "m_backgroundWorker");
            // Waits until the worker is idle before Find Now, so the search starts from an idle
            // worker.
            while (worker.IsBusy)
                Application.DoEvents();
            // The search runs on the background worker; its results come back through the message
            // loop, which the waits below pump.
            ModalDriver.Call(search, "SearchButtonClicked", null, EventArgs.Empty);
            DateTime end = DateTime.Now.AddSeconds(10);
            // One pass of the loop before checking, so the just-started search shows as busy.
            Application.DoEvents();
            // Waits while the worker runs or the Stop button is still on, with a ten-second limit
            // so a stuck search cannot hang the test.
            while ((worker.IsBusy || ModalDriver.Field<Button>(search, "m_stopSearchButton").Enabled) && DateTime.Now < end)
                Application.DoEvents();
            // Sorting makes the result independent of the order results arrived in.
            return ResultList().Items.Cast<ListViewItem>().Select(i => i.Text).OrderBy(t => t).ToArray();
        }

        private ListView ResultList()
        {
            return ModalDriver.Field<ListView>(search, "m_listView");
        }

        [Fact]
        public void ASearchFindsTheSystemsHoldingAllOrAnyOfTheWords()
        {
            // All-words mode keeps only systems matching both "florida" and "east".
            Assert.Equal(new[] { "FL83-E", "FL83-EF" }, Search("florida east", true));
            // Any-word mode gives the union: the four Florida systems plus the two UTM ones.
            Assert.Equal(new[] { "FL83-E", "FL83-EF", "FL83-NF", "FL83-WF", "UTM83-17", "UTM84-17N" }, Search("florida utm", false));
            Assert.Empty(Search("mars", false));
        }

        [Fact]
        public void APickedResultIsSelectedAndAddedToTheFavoritesFile()
        {
            Search("west", true);
            ListViewItem west = Assert.Single(ResultList().Items.Cast<ListViewItem>());
            // The selection reaches the panel's SelectedGCS only once its messages are handled.
            west.Selected = true;
            Application.DoEvents();

            Assert.Equal("FL83-WF", panel.SelectedGCS.Name);

            ModalDriver.Call(search, "AddFavoriteButtonClicked", null, EventArgs.Empty);
            // Adding a favorite changes the library control's in-memory organization; this call
            // writes it to the favorites file.
            ModalDriver.Field<LibrarySelectionControl>(panel, "m_librarySelectionControl").WriteOrganizationFiles();

            string favorites = File.ReadAllText(FavoritesFile);
            Assert.Contains("<KeyName>FL83-WF</KeyName>", favorites);
        }

        [Fact]
        public void ClosingThePickerDuringASearchEndsTheSearchQuietly()
        {
            ModalDriver.Field<TextBox>(search, "m_searchTextField").Text = "florida";
            ModalDriver.Call(search, "SearchButtonClicked", null, EventArgs.Empty);
            BackgroundWorker worker = ModalDriver.Field<BackgroundWorker>(search, "m_backgroundWorker");
            // The form is closed while the search is still running; the test passes if the worker
            // stops within the wait and nothing is thrown.
            host.Dispose();
            DateTime end = DateTime.Now.AddSeconds(10);
            while (worker.IsBusy && DateTime.Now < end)
                Application.DoEvents();
            Assert.False(worker.IsBusy);
        }

        // A favorites file read into a second panel; its library control.
        private LibrarySelectionControl Organized(string file, string xml)
        {
            File.WriteAllText(file, xml);
            // A second panel on the same form reads the given file as its favorites and shares the
            // recording form provider.
            GCSSelectionPanel organized = new GCSSelectionPanel(null, file, host, null, true, true, false, forms, null);
            organized.Dock = DockStyle.Fill;
            host.Controls.Add(organized);
            // Put in front of the first panel so it is the one laid out and shown.
            organized.BringToFront();
            Application.DoEvents();
            return ModalDriver.Field<LibrarySelectionControl>(organized, "m_librarySelectionControl");
        }

        [Fact]
        public void SavingTheFavoritesKeepsTheGroupNamesAndReportsAFailedWrite()
        {
            // "NewGroup" is also a key of the string table, which shows it as "New Group".
            string file = Path.Combine(folder, "organized.xml");
            LibrarySelectionControl library = Organized(file,
                "<Organization><Root><Name>Favorites</Name><Groups><Item><Name>NewGroup</Name></Item></Groups></Root></Organization>");
            // The tree shows the table's text for the stored name.
            Assert.Equal("New Group", ModalDriver.Field<TreeView>(library, "m_treeView").Nodes[0].Nodes[0].Text);

            ModalDriver.Call(library, "AddGCSToFavorites", new BaseGCS("FL83-WF"));
            library.WriteOrganizationFiles();
            // The file keeps the raw name "NewGroup", not the label the tree showed.
            Assert.Contains("<Name>NewGroup</Name>", File.ReadAllText(file));

            // The file's place is taken by a folder, so the next save cannot be written.
            File.Delete(file);
            // A folder at the file's path makes the next write fail, and the failure must reach
            // the caller.
            Directory.CreateDirectory(file);
            Assert.ThrowsAny<Exception>(() => library.WriteOrganizationFiles());
        }

        [Fact]
        public void AGroupDroppedOnAMemberBesideItStaysInItsGroup()
        {
            LibrarySelectionControl library = Organized(Path.Combine(folder, "florida.xml"),
                "<Organization><Root><Name>Favorites</Name><Groups><Item><Name>Florida</Name>" +
                "<Members><Item><KeyName>FL83-WF</KeyName></Item></Members>" +
                "<Groups><Item><Name>East</Name></Item><Item><Name>West</Name></Item></Groups></Item></Groups></Root></Organization>");
            TreeView tree = ModalDriver.Field<TreeView>(library, "m_treeView");
            TreeNode florida = tree.Nodes[0].Nodes[0];
            florida.Expand();
            Application.DoEvents();
            // Inside Florida the subgroups come first and the member last.
            TreeNode east = florida.Nodes[0];
            TreeNode member = florida.Nodes.Cast<TreeNode>().Last();
            Assert.StartsWith("FL83-WF", member.Text);

            // The drop point is given in screen coordinates, two pixels in from the member row's
            // left edge and halfway down it.
            System.Drawing.Point at = tree.PointToScreen(new System.Drawing.Point(member.Bounds.X + 2, member.Bounds.Y + member.Bounds.Height / 2));
            // The dragged data is the East node; Move and Copy are allowed and Move is the effect.
            DragEventArgs drop = new DragEventArgs(new DataObject(east), 0, at.X, at.Y, DragDropEffects.Move | DragDropEffects.Copy, DragDropEffects.Move);
            ModalDriver.Call(library, "DragDrop", tree, drop);

            Assert.Same(florida, east.Parent);
            // East moves from first to after West, at the end of Florida's groups next to the
            // member it was dropped on, and stays under Florida.
            Assert.Equal(new[] { "West", "East" }, florida.Nodes.Cast<TreeNode>().Take(2).Select(n => n.Text));
        }

        [Fact]
        public void PropertiesShowThePickedSystem()
        {
            // Only one system holds both words, so Single picks it.
            Search("florida north", true);
            ResultList().Items.Cast<ListViewItem>().Single().Selected = true;
            Application.DoEvents();

            // The button asks the form provider to show the properties dialog, so the recorded
            // rows are the ones it would have shown.
            ModalDriver.Call(search, "PropertiesButtonClicked", null, EventArgs.Empty);

            string[][] rows = forms.ShownRows;
            Assert.Contains(new[] { "Name", "FL83-NF" }, rows);
            Assert.Contains(new[] { "Projection", "LM2SP" }, rows);
            Assert.Contains(new[] { "EPSG", "2238" }, rows);
        }

        [Fact]
        public void TheLibraryTreeListsItsGroupsAndTheirMembers()
        {
            // The main panel's library control, built with a favorites path that did not yet
            // exist.
            LibrarySelectionControl library = ModalDriver.Field<LibrarySelectionControl>(panel, "m_librarySelectionControl");
            TreeView tree = ModalDriver.Field<TreeView>(library, "m_treeView");

            // The favorites file (made as it was missing) comes first, then the library.
            Assert.Equal(2, tree.Nodes.Count);
            // Building the panel created the missing favorites file.
            Assert.True(File.Exists(FavoritesFile));
            TreeNode libraryNode = tree.Nodes[1];
            Assert.Equal(new[] { "LL", "UTM", "USA-FL", "Uncategorized" }, libraryNode.Nodes.Cast<TreeNode>().Select(n => n.Text));

            TreeNode florida = libraryNode.Nodes[2];
            // A group's members are loaded when it is about to expand, so calling the handler
            // fills the node.
            ModalDriver.Call(library, "HandleBeforeExpandEvent", tree, new TreeViewCancelEventArgs(florida, false, TreeViewAction.Expand));
            Assert.Equal(4, florida.Nodes.Count);
            // A member is shown as its name, a dash, then its description.
            Assert.Equal("FL83-EF - NAD83 Florida State Planes, East Zone, US Foot", florida.Nodes[0].Text);

            // Every library member is in a group: none is left uncategorized.
            TreeNode uncategorized = libraryNode.Nodes[3];
            ModalDriver.Call(library, "HandleBeforeExpandEvent", tree, new TreeViewCancelEventArgs(uncategorized, false, TreeViewAction.Expand));
            Assert.Empty(uncategorized.Nodes);
        }
    }
}
