/*
 * Loads a pay item XML file, attaches the structures standards read from a year-specific
 * spreadsheet, and shows them per bridge in a tri-state tree so the user can tick the standards
 * each bridge needs. On Process, each ticked standard's PDF is downloaded into the temp folder
 * from a base URL chosen by the letting month and year. The PDFs are then merged into one PDF and
 * one text index per bridge in the output folder. The shared state is uri1, validURI, bridgeList
 * and the tree. The month and year combos rewrite uri1 and validURI through setCurrentUri, and
 * validateData enables Process only when the output folder exists and validURI is true.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using iTextSharp.text.pdf;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using iTextSharp.text;
using System.Linq;
using RikTheVeggie;
using System.Drawing;
using System.Net;
using System.Net.NetworkInformation;

namespace StructuresPayItemStandardBuilder
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Pay items from the last loaded file, after standards were merged in and
        /// RemovePayItemsWithoutStandards filtered them.
        /// </summary>
        private List<PayItem> payItemList = new List<PayItem>();
        /// <summary>
        /// Bridge number to its pay items. It is sorted by key string, so buildTreeview lists
        /// bridges in ordinal string order. Add Bridge and AddStandardToBridgeList also add to it,
        /// so a rebuild of the tree keeps user additions.
        /// </summary>
        private SortedDictionary<string, List<PayItem>> bridgeList = new SortedDictionary<string, List<PayItem>>();
        /// <summary>
        /// Standards read from the mapping spreadsheet of the year picked in the constructor. It is
        /// used to attach standards to pay items and to look up legacy numbers for the text index.
        /// </summary>
        internal List<StructuresStandard> standardsList = new List<StructuresStandard>();
        /// <summary>
        /// Distinct standard numbers, including goes-with numbers, used by the loaded pay items. It
        /// is reset before each load and sorted after it.
        /// </summary>
        private List<string> usedStandards = new List<string>();
        /// <summary>
        /// Rebuilt by BuildBridgePDFList just before merging. The key is the bridge node text with
        /// its prefix, and the value is the texts of the checked standard nodes under that bridge.
        /// </summary>
        private Dictionary<string, List<string>> bridgePDFList;
        private Dictionary<string, List<string>> bridgeTextList;
        private bool validData = false;
        private List<string> payitems = new List<string>();
        /// <summary>
        /// Base download URL for the applicable standards year. setCurrentUri always ends it with
        /// "/" so a padded standard file name can be appended directly.
        /// </summary>
        private string uri1 = "";
        /// <summary>
        /// Year key to base URL, parsed from the uri setting. Its keys are the only items of the
        /// year combo.
        /// </summary>
        private Dictionary<string, string> yearURIList = new Dictionary<string, string>();
        /// <summary>
        /// Pay item number given to standards the user adds by hand. InsertCustomStandardNode finds
        /// that pay item's tree node by checking whether its text starts with this value.
        /// </summary>
        private string CustomPayitemString = "User Added Standards";
        private string CustomPayitemDescription = "";
        private string CustomStandardDescription = "User added standard";
        /// <summary>
        /// Text prefix of every top-level bridge node. It is removed again to get the bridge number
        /// for dialogs and the bridge part of output file names.
        /// </summary>
        private const string bridgeNodePrefix = "BRIDGE: ";
        /// <summary>
        /// Created in the constructor, not in InitializeComponent. Every selection, download list
        /// and per-bridge output is read back from its nodes.
        /// </summary>
        private TriStateTreeView triStateTreeView;
        /// <summary>
        /// Writer shared by exportToXml and the recursive saveNode. It is open only while
        /// exportToXml runs.
        /// </summary>
        private StreamWriter sr;
        private string structuresPayItemFilename = "";
        /// <summary>
        /// After loadYearURI this holds the key of the last parsed year entry, which chooses the
        /// mapping spreadsheet.
        /// </summary>
        private string year = string.Empty;
        /// <summary>
        /// "Number: description" strings filled by StructuresStandard.readStandardsFile and then
        /// sorted. They are handed to FormAddStandard as the list of standards the user can pick
        /// from.
        /// </summary>
        internal List<string> standardNumberDescriptionList = new List<string>();
        private string frontPDFFilename = string.Empty;
        private string backPDFFilename = string.Empty;
        private string helpFilePath = string.Empty;
        /// <summary>
        /// Crosswalk download address, taken from the autoIncludeFrontPDFFilename setting. It is
        /// saved as crosswalk.pdf in the temp folder.
        /// </summary>
        private string crosswalkPath = string.Empty;
        /// <summary>
        /// False when the selected letting date falls in a standards year marked as not released
        /// yet. validateData requires it, together with an existing output folder, before enabling
        /// Process.
        /// </summary>
        private bool validURI = false;

        /// <summary>
        /// The order of steps matters. loadYearURI must set year before the mapping file name is
        /// built, and the triStateTreeView must be added after InitializeComponent has created the
        /// form's controls. The combos are filled last because selecting items in them fires
        /// handlers that call setCurrentUri, which touches labelStandardsYear and buttonProcess.
        /// </summary>
        public MainForm(string mappingFileName)
        {
            // year comes back as the last configured key, so the newest configured year's
            // spreadsheet is loaded.
            yearURIList = loadYearURI(ref year);            
            helpFilePath = StructuresPayItemStandardBuilder.Properties.Settings.Default.HelpFilePath;
            crosswalkPath = StructuresPayItemStandardBuilder.Properties.Settings.Default.autoIncludeFrontPDFFilename;
            structuresPayItemFilename = returnYearMappingFile(year);
            // Besides returning the standards, this fills standardNumberDescriptionList, which is
            // passed in by reference.
            standardsList = StructuresStandard.readStandardsFile(structuresPayItemFilename,standardNumberDescriptionList);
            standardNumberDescriptionList.Sort();
            InitializeComponent();
            triStateTreeView = new TriStateTreeView();
            triStateTreeView.Font = new Font(StructuresPayItemStandardBuilder.Properties.Settings.Default.fontfamily, StructuresPayItemStandardBuilder.Properties.Settings.Default.fontsize);
            triStateTreeView.AutoSize = true;
            triStateTreeView.Location = new System.Drawing.Point(12, 95);
            triStateTreeView.Name = "triStatetriStateTreeView";
            triStateTreeView.Size = new System.Drawing.Size(755, 330);
            triStateTreeView.Anchor = ((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right;
            triStateTreeView.TabIndex = 0;
            this.Controls.Add(triStateTreeView);
            // Removes the placeholder items that InitializeComponent put in the combo.
            comboBoxYear.Items.Clear();
            foreach (KeyValuePair<string, string> kvp in yearURIList)
            {
                comboBoxYear.Items.Add(kvp.Key);
            }
            // Requires at least two configured years, or this throws ArgumentOutOfRangeException.
            // Setting the index already raises SelectedIndexChanged and runs setCurrentUri while
            // the month index is still -1, which counts as the first half of the year.
            comboBoxYear.SelectedIndex = 1;
            // Index 6 is July in the month list. This fires comboBoxMonth_SelectedIndexChanged,
            // which recomputes uri1 with both selections in place.
            comboBoxMonth.SelectedIndex = 6;
            // Computes uri1 again with both combos set. The result matches the handler call that
            // just ran.
            uri1 = setCurrentUri(yearURIList);
            // The output folder box is still empty here, so validateData would also leave the
            // button disabled until a folder is chosen.
            buttonProcess.Enabled = false;
            lblStatus.Visible = false;
            // Right-clicks on bridge nodes open the Add Standard context menu.
            triStateTreeView.NodeMouseClick += new TreeNodeMouseClickEventHandler(triStateTreeView_MouseDown);
        }

        private string returnYearMappingFile(string year)
        {
            structuresPayItemFilename = Path.GetDirectoryName(Assembly.GetExecutingAssembly().CodeBase);
            structuresPayItemFilename = structuresPayItemFilename + "\\"
                + year + "StructuresPayItemToStandardReferences.xlsx";
            structuresPayItemFilename = structuresPayItemFilename.Replace("file:\\", "");
            // Mono gives the CodeBase directory as "file:/dir", with a forward slash.
            structuresPayItemFilename = structuresPayItemFilename.Replace("file:", "");
            return structuresPayItemFilename;
        }

        /// <summary>
        /// Picks the base URL of the fiscal year that the letting month and year fall in. January
        /// to June (index 0–5, and also -1 when no month is chosen) map to the previous year's key,
        /// and July to December map to the selected year. For year text Y and March, the key looked
        /// up is Y-1 and the label reads "FY Y-1-" plus the last two digits of Y.
        /// </summary>
        private string setCurrentUri(Dictionary<string, string> uriList)
        {
            string currentUri = string.Empty;
            string an = comboBoxYear.Text;
            int fy = 0;
            if (comboBoxMonth.SelectedIndex <= 5)
            {
                string bn = comboBoxYear.Text;
                // If the year text is not a number, fy stays 0 and the key becomes "-1".
                int.TryParse(bn, out fy);
                fy--;
                an = fy.ToString();
            }
            int year1;
            int.TryParse(an, out year1);
            int year2 = year1+1;
            // Keeps the digits after the first two, so a four-digit year gives two digits. If
            // parsing failed, year2 is 1 and Substring(2) throws ArgumentOutOfRangeException.
            string year2Print = year2.ToString().Substring(2);
            
            // If no key matches, currentUri stays empty and is returned as just "/", and the label
            // keeps its previous text.
            foreach (KeyValuePair<string, string> kvp in uriList)
            {

                if (kvp.Key == an)
                {
                    labelStandardsYear.Text = "Applicable standards year: FY " + an + "-" + year2Print;
                    currentUri = kvp.Value;
                }
            }
            // A second-half month with the first year in the combo points past the first
            // configured year, so that combination is reported as not released and Process is
            // blocked through validURI.
            if ((comboBoxMonth.SelectedIndex >= 6) && (comboBoxYear.SelectedIndex == 0))
            {
                labelStandardsYear.Text = "Applicable standards year: FY " + an + "-" + year2Print + " not released yet";
                validURI = false;
            }
            else
                validURI = true;
            // Re-evaluates the Process button right away, because validURI may have just changed.
            validateData();
            if (!currentUri.EndsWith("/"))
            {
                currentUri += "/";
            }
            return currentUri;
        }


        /// <summary>
        /// The uri setting is a ';'-separated list of "year?url" segments. The loop stops one short
        /// of the last segment, so only segments that are followed by a ';' become entries. For
        /// "A?u1;B?u2;" the result is {A: u1, B: u2} and year ends as "B". A segment without '?'
        /// throws IndexOutOfRangeException, and a repeated year throws ArgumentException from Add.
        /// </summary>
        private Dictionary<string, string> loadYearURI(ref string year)
        {
            Dictionary<string, string> yearURIList = new Dictionary<string, string>();
            //WEB address for the downloaded standards
            string mappedFilename = StructuresPayItemStandardBuilder.Properties.Settings.Default.uri;
            //Split line for .xlsx files
            string[] lines1 = mappedFilename.Split(';');
            if (lines1.Count() > 0)
            {
                for (int i = 0; i < lines1.Count()-1; i++)
                {
                    string[] items = lines1[i].Split('?');                    
                    year = items[0];
                    yearURIList.Add(items[0], items[1]);
                }
            }            
            return yearURIList;
        }
        
        /// <summary>
        /// Loading runs in a fixed order. Pay items are read first, then standards are attached,
        /// then pay items with no standards on "No..." bridges are dropped, then the rest are
        /// grouped by bridge and the tree is rebuilt. RemovePayItemsWithoutStandards depends on the
        /// merged standards, and the grouping depends on the filtered list.
        /// </summary>
        private void buttonPayItemFile_Click(object sender, EventArgs e)
        {
            //PayItemList will populate the list of pay items, 
            //the related standards (a pay item can have 0-many standards),
            //and the included structures (can have 0-many structures inside the bridge)
            //pay items are grouped in bridges, so instead of a flat list, we need a list of lists

            FileDialog dlg = new OpenFileDialog();
            dlg.Filter = "xml files (*.xml)|*.xml|All files (*.*)|*.*";
            bool doTreeViewShellLoad = true;
            // The user is asked to confirm only when there is a tree to lose. If the file dialog
            // is cancelled after confirming, the tree is left as it was.
            if (triStateTreeView.Nodes.Count > 0)
            {
                if (MessageBox.Show("Loading a new data file will clear current Bridge & Standards selections \r\nDo you want to continue?", "Reset Selections", MessageBoxButtons.OKCancel) != DialogResult.OK)
                {
                    doTreeViewShellLoad = false;
                }
            }
            
            if (doTreeViewShellLoad)
            { 
                if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    //clear the tree
                    triStateTreeView.Nodes.Clear();
                    Cursor.Current = Cursors.WaitCursor;
                    string fileName = dlg.FileName;                                        
                    textBoxPayItemFile.Text = fileName;
                    string projectID = "";
                    // A fresh list is needed because RemovePayItemsWithoutStandards appends to the
                    // field without clearing it.
                    usedStandards = new List<string>();
                    // projectID is filled through ref and shown in lblActiveProject below.
                    payItemList = PayItem.readPayItemFile(fileName, ref projectID);
                    payItemList = PayItem.mergeStandardsIntoPayItems(payItemList, standardsList);
                    payItemList = RemovePayItemsWithoutStandards(payItemList, usedStandards);
                    usedStandards.Sort();
                    bridgeList = PayItem.CreateBridgePayItemList(payItemList);
                    lblActiveProject.Text = "Project ID: " + projectID;
                    buildTreeview(triStateTreeView.Nodes, bridgeList);
                    Cursor.Current = Cursors.Default;
                }
            }
        }
        
        /// <summary>
        /// Builds three levels: bridge, then pay item, then standard. A standard's goes-with
        /// standards are added as siblings under the same pay item, not nested under the standard.
        /// Each standard node's Name is its bare number. Its text, "number: description", is what
        /// later drives downloads and output.
        /// </summary>
        private void buildTreeview(System.Windows.Forms.TreeNodeCollection parentNodes, SortedDictionary<string, List<PayItem>> bridgeList)
        {
            if (bridgeList != null)
            {
                if (bridgeList.Count > 0)
                {
                    foreach (KeyValuePair<string, List<PayItem>> kvp in bridgeList)
                    {
                        TreeNode tnbridgeNumber = new TreeNode(bridgeNodePrefix + kvp.Key);
                        // treeViewNodesSelected treats state image indexes 1 and 2 as selected.
                        // The meaning of each index comes from TriStateTreeView.
                        tnbridgeNumber.StateImageIndex = 1;
                        tnbridgeNumber.NodeFont = new Font(triStateTreeView.Font, FontStyle.Bold | FontStyle.Underline);
                        parentNodes.Add(tnbridgeNumber);
                        tnbridgeNumber.Text = tnbridgeNumber.Text;
                        foreach (PayItem pi in kvp.Value)
                        {
                            TreeNode tn = new TreeNode(FormatPayItemNumber(pi.payItemNumber) + ": " + pi.payItemDescription.TrimEnd());                            
                            // Pay items with no standards are shown only while the Show empty
                            // payitems box is checked; otherwise they are left out of the tree.
                            // That box starts hidden.
                            if (checkBoxShowEmptyPayitems.Checked && pi.standardsList.Count == 0)
                            {
                                tnbridgeNumber.Nodes.Add(tn);                                  
                            }                                
                            else if (pi.standardsList.Count > 0)
                            {                                    
                                tnbridgeNumber.Nodes.Add(tn);
                                // Every pay item reaching this branch has at least one standard,
                                // so the loop below always runs and the node ends up dark green.
                                tn.NodeFont = new Font(triStateTreeView.Font, FontStyle.Bold);
                                tn.ForeColor = Color.DarkSeaGreen;

                                if (pi.standardsList.Count > 0)
                                {
                                    foreach (StructuresStandard standard in pi.standardsList)
                                    {
                                        // The download step cuts this text at its first ':' to get
                                        // the standard number, so the number must come before the
                                        // colon.
                                        TreeNode stdNode = new TreeNode(standard.standardNumber + ": " + standard.standardDescription);
                                        stdNode.Name = standard.standardNumber;
                                        tn.Nodes.Add(stdNode);
                                        foreach (StructuresStandard singleStandard in standard.goesWithStandards)
                                        {
                                            TreeNode stdNode2 = new TreeNode(singleStandard.standardNumber + ": " + singleStandard.standardDescription);
                                            stdNode2.Name = singleStandard.standardNumber;
                                            tn.Nodes.Add(stdNode2);
                                        }
                                        
                                        tn.ForeColor = Color.DarkGreen;
                                    }                                        
                                }             
                            }
                        }
                    }
                    // Every bridge starts unchecked and fully expanded. Nodes[0] exists because
                    // bridgeList held at least one entry, and each entry adds a bridge node.
                    foreach (TreeNode tn in triStateTreeView.Nodes)
                    {
                        tn.Checked = false;
                        tn.ExpandAll();
                    }
                    triStateTreeView.Nodes[0].EnsureVisible();
                }
            }
        }


        /// <summary>
        /// Writes the tree as nested tag lines. Each top-level node and each node with children
        /// becomes an opening and a closing line named by its text. Leaf nodes are written as plain
        /// text lines between them. The file is overwritten, not appended to.
        /// </summary>
        public void exportToXml(TreeView tv, string filename)
        {
            sr = new StreamWriter(filename, false, System.Text.Encoding.UTF8);
            sr.WriteLine("<?xml version=\"1.0\" encoding=\"utf-8\" ?>");
            foreach (TreeNode tn in tv.Nodes)
            {
                sr.WriteLine("<" + tn.Text + ">");
                saveNode(tn.Nodes);
                sr.WriteLine("</" + tn.Text + ">");
            }
            sr.Close();
        }

        /// <summary>
        /// Recursive helper for exportToXml. It writes through the shared sr field, so it works
        /// only while exportToXml has sr open.
        /// </summary>
        private void saveNode(TreeNodeCollection tnc)
        {
            foreach (TreeNode tn in tnc)
            {
                if (tn.Nodes.Count > 0)
                {
                    sr.WriteLine("<" + tn.Text + ">");
                    saveNode(tn.Nodes);
                    sr.WriteLine("</" + tn.Text + ">");
                }
                else
                    sr.WriteLine(tn.Text);
            }
        }

        /// <summary>
        /// Rebuilds the tree from an XML file the user picks. The root element becomes the single
        /// top node, and addTreeNode fills in everything below it. Any XmlException or other
        /// failure is only reported in a message box, and the cursor is reset in finally in both
        /// cases.
        /// </summary>
        private void populateTreeview()
        {
            OpenFileDialog openXmlDialog = new OpenFileDialog();
            openXmlDialog.Title = "Open XML Document";
            openXmlDialog.Filter = "XML Files (*.xml)|*.xml";
            openXmlDialog.FileName = Application.StartupPath + @"c:\temp\tree.xml";

            if (openXmlDialog.ShowDialog() == DialogResult.OK)
            {
                try
                {
                    Cursor = Cursors.WaitCursor;
                    XmlDocument xDoc = new XmlDocument();
                    // With no resolver, external DTDs and entities referenced by the file are not
                    // fetched during Load.
                    xDoc.XmlResolver = null;

                    xDoc.Load(openXmlDialog.FileName);

                    triStateTreeView.Nodes.Clear();

                    triStateTreeView.Nodes.Add(new TreeNode(xDoc.DocumentElement.Name));
                    TreeNode tNode = new TreeNode();
                    tNode = triStateTreeView.Nodes[0];
                    addTreeNode(xDoc.DocumentElement, tNode);
                    triStateTreeView.ExpandAll();
                }
                catch (XmlException xmlEx)
                {
                    MessageBox.Show(xmlEx.Message);

                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
                finally
                {
                    Cursor = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// Each XML child becomes a tree node titled with its node name, for example "#text" for
        /// text content, and is then filled in recursively. A node without children replaces its
        /// own title with its trimmed OuterXml, so text nodes end up showing their content.
        /// treeNode.Nodes[x] is the node just added because treeNode starts with no children and
        /// nodes are appended in order.
        /// </summary>
        private void addTreeNode(XmlNode xmlNode, TreeNode treeNode)
        {
            XmlNode xNode;
            TreeNode tNode;
            XmlNodeList xNodeList;
            if (xmlNode.HasChildNodes) //The current node has children
            {
                xNodeList = xmlNode.ChildNodes;
                for (int x = 0; x <= xNodeList.Count - 1; x++)
                {
                    xNode = xmlNode.ChildNodes[x];
                    treeNode.Nodes.Add(new TreeNode(xNode.Name));
                    tNode = treeNode.Nodes[x];
                    addTreeNode(xNode, tNode);
                }
            }
            else //No children, so add the outer xml (trimming off whitespace)
                treeNode.Text = xmlNode.OuterXml.Trim();
        }

        /// <summary>
        /// Left-pads the three '-'-separated parts of a pay item number with spaces to widths 4, 3
        /// and 3 so the numbers line up in the tree. "1-2-3" becomes "   1-  2-  3". Longer parts
        /// are not cut. Any value without exactly three parts is returned unchanged.
        /// </summary>
        private string FormatPayItemNumber(string payItemIn)
        {
            string formattedPayItem = "";
            string formattedbridgeNumber = "";
            string formattedSubInt = "";
            string[] split = payItemIn.Split('-');
            if (split.Count() == 3)
            {
                formattedPayItem = split[0].PadLeft(4);
                formattedbridgeNumber = split[1].PadLeft(3);
                formattedSubInt = split[2].PadLeft(3);
                return formattedPayItem + "-" + formattedbridgeNumber + "-" + formattedSubInt;
            }
            else
            {
                return payItemIn;
            }
        }

        /// <summary>
        /// Keeps every pay item except those with no standards whose bridge number starts with "No"
        /// (case-sensitive). While keeping items it records their standard numbers, and each
        /// standard's goes-with numbers, in the usedStandards field once each. Goes-with numbers
        /// are gathered only the first time their parent number is seen. The standardsNumber
        /// parameter is not read; the field is written directly.
        /// </summary>
        private List<PayItem> RemovePayItemsWithoutStandards(List<PayItem> payItemList, List<string> standardsNumber)
        {
            //if a pay item has no standards, remove it from the treeview
            
            List<PayItem> trimmedPayItemList = new List<PayItem>();
            foreach (PayItem payItem in payItemList)
            {
                //at least one standard associated with a payitem
                if (payItem.standardsList.Count > 0||!payItem.payItemBridgeNumber.StartsWith("No"))
                {
                    foreach (StructuresStandard standard in payItem.standardsList)
                    {
                        if (!usedStandards.Contains(standard.standardNumber))
                        {                            
                            usedStandards.Add(standard.standardNumber);
                            foreach (StructuresStandard gws in standard.goesWithStandards)
                            {
                                if (!usedStandards.Contains(gws.standardNumber))
                                {                                    
                                    usedStandards.Add(gws.standardNumber);
                                }
                                
                            }
                        }
                    }
                    trimmedPayItemList.Add(payItem);
                }
            }
            return trimmedPayItemList;
        }


        /// <summary>
        /// The work runs in order: build the download list, fetch each file into the temp folder,
        /// collect the checked standards per bridge, merge the per-bridge PDFs and text files, open
        /// the output folder, and delete the temporary standard PDFs. Any exception not caught
        /// further in lands in the outer catch, which hides the progress bar and reports it.
        /// </summary>
        private void downloadPDFFiles(string outputPdfFileName, bool IncludeCrosswalk = false)
        {
            try
            {
                //this list of files will be merged at the end of this routine
                string[] fileinsertFilenamelistFront = StructuresPayItemStandardBuilder.Properties.Settings.Default.autoIncludeFrontPDFFilename.Split(';');                                
                List<string> insertFilenamelistFront = new List<string>();
                
                string[] fileinsertFilenamelistEnd = StructuresPayItemStandardBuilder.Properties.Settings.Default.autoIncludeBackPDFFilename.Split(';');                
                List<string> insertFilenamelistEnd = new List<string>();                
                
                List<string> downLoadFilenames = new List<string>();                
                // Front entries are collected only when the crosswalk is wanted. They are not
                // downloaded here; the crosswalk itself is fetched from crosswalkPath inside the
                // loop.
                if (checkBoxIncludeCrosswalk.Checked)
                {
                    foreach (string item in fileinsertFilenamelistFront)
                    {
                        if (item != null && item != string.Empty)
                            insertFilenamelistFront.Add(item);
                    }
                }                
                // Checked standard node texts across all bridges, so a standard checked under
                // several bridges appears more than once.
                downLoadFilenames.AddRange(getPDFDownloadList());
                // Back files come from a ';'-separated setting, and empty segments such as one
                // after a trailing ';' are skipped. They are downloaded after the standards and
                // appended to every bridge PDF.
                foreach (string item in fileinsertFilenamelistEnd)
                {
                    if (item != null && item != string.Empty)
                        insertFilenamelistEnd.Add(item);
                }                                
                downLoadFilenames.AddRange(insertFilenamelistEnd);
                List<string> errorfileDownload = new List<string>();



                // With no files to fetch, Maximum drops to 0, which also lowers Minimum to 0, and
                // setting Value to 1 then throws. That exception lands in the outer catch.
                progressBar1.Minimum = 1;
                progressBar1.Maximum = downLoadFilenames.Count;
                //initialize the progress bar 
                progressBar1.Value = 1;
                // Set the Step property to a value of 1 to represent each file being downloaded.
                progressBar1.Step = 1;
                //display the progress bar 
                progressBar1.Visible = true;


                lblStatus.Text = "Preparing to download standards";
                lblStatus.Visible = true;
                List<string> downloadedPDFFilenameList = new List<string>();
                Cursor.Current = Cursors.WaitCursor;
                bool crossWalkValid = false;
                
                foreach (string filename in downLoadFilenames)
                {
                    using (WebClient wc = new WebClient())
                    {

                        // For a standard entry such as "12345: Deck", the text before the first
                        // ':' is the local name "12345".
                        int idx1 = filename.IndexOf(':');
                        string localFilename = filename;
                        string remoteFilename = string.Empty;
                        string remoteUrl = string.Empty;

                        
                        if (idx1 >= 0)
                        {
                            localFilename = filename.Substring(0, idx1);
                        }
                        //if the configured pdfFileDownload sections starts with http, then 
                        //this is not a standards filename
                        if (filename.ToLower().StartsWith("http"))
                        {
                            remoteFilename = filename;
                            remoteUrl = remoteFilename;
                        }
                        else
                        {
                            remoteFilename = localFilename + ".pdf";
                            // A standard's file name is padded with leading zeros to nine
                            // characters including ".pdf". "12345" stays "12345.pdf", and "1234"
                            // becomes "01234.pdf".
                            remoteFilename = remoteFilename.PadLeft(9,'0');
                            remoteUrl = uri1 + remoteFilename;
                        }
                        lblStatus.Text = "Downloading: " + remoteUrl;
                        //increment the progress bar
                        progressBar1.PerformStep();
                        // Downloads are synchronous on the UI thread, so this lets the status
                        // label and progress bar repaint between files.
                        Application.DoEvents();
                        wc.DownloadProgressChanged += WcOnDownloadProgressChanged;
                        wc.DownloadFileCompleted += Wc_DownloadFileCompleted;
                        // The crosswalk is tried on the first iteration. A failed attempt leaves
                        // crossWalkValid false, so the next iteration tries again and adds another
                        // entry to the error list.
                        if (checkBoxIncludeCrosswalk.Checked && !crossWalkValid)
                        {
                            try
                            {
                                wc.DownloadFile(new Uri(this.crosswalkPath), Path.GetTempPath() + "crosswalk.pdf");
                                crossWalkValid = true ;                                    
                            }
                            catch
                            {
                                errorfileDownload.Add(StructuresPayItemStandardBuilder.Properties.Settings.Default.autoIncludeFrontPDFFilename);
                                crossWalkValid = false;
                            }
                        }

                        string downloadedFilename = Path.GetTempPath() + Path.GetFileName(remoteFilename);
                        // Each temp file is downloaded only once even when several bridges use it.
                        // The name is recorded before the attempt, so a failed download still sits
                        // in the list; GetStandardPDFFilename later skips paths that do not exist.
                        if (downloadedPDFFilenameList.Contains(downloadedFilename) == false)
                        {
                            downloadedPDFFilenameList.Add(downloadedFilename);
                            try
                            {
                                wc.DownloadFile(new Uri(remoteUrl), downloadedFilename);
                            }
                            catch
                            {
                                errorfileDownload.Add(remoteUrl);
                            }
                        }
                    }
                }
                
                Cursor.Current = Cursors.Default;
                lblStatus.Text = "PDF Download Complete";

                //do the stuff to build the bridge pdfs
                lblStatus.Text = "Generating Bridge PDF files";
                // Collects the checked standard texts per bridge from the tree's current state
                // into bridgePDFList.
                BuildBridgePDFList(triStateTreeView);

                // The crosswalk is put in front only if the box is checked and the download
                // succeeded. textBoxPDFFilename holds the output folder, not a file name.
                if (!MergePDFs(bridgePDFList, standardsList, textBoxPDFFilename.Text, downloadedPDFFilenameList, insertFilenamelistFront, insertFilenamelistEnd, crosswalkPath, checkBoxIncludeCrosswalk.Checked && crossWalkValid))
                    MessageBox.Show("One or more bridge PDF files could not be completely generated");
                lblStatus.Text = "PDF Generation complete";

                if (errorfileDownload.Count > 0)
                {
                    string errorMsg = "The following files could not be downloaded: \n";
                    foreach (string errorfile in errorfileDownload)
                        errorMsg += errorfile + "\n";
                    MessageBox.Show(errorMsg);
                }
                try
                {
                    string pathString = textBoxPDFFilename.Text + "\\";
                    // Opens Explorer on the output folder. Any failure to start it is ignored.
                    System.Diagnostics.Process.Start("explorer", pathString);
                }
                catch (Exception exc)
                {
                }
                //delete the temporary files downloaded into the temp directory
                DeleteTemporaryPDFFiles(downloadedPDFFilenameList);
                progressBar1.Visible = false;
            }
            catch(Exception e)
            {
                Cursor.Current = Cursors.Default;
                progressBar1.Visible = false;
                MessageBox.Show("Unable to generate PDF files: \n" + e.Message);
            }
            
        }

        /// <summary>
        /// Returns the texts of checked third-level nodes, which are the standards under each pay
        /// item under each bridge, in tree order and with repeats across bridges.
        /// </summary>
        private List<string> getPDFDownloadList()
        {
            List<string> rv = new List<string>();
            
            foreach (TreeNode tnBridge in triStateTreeView.Nodes)
            {
                foreach (TreeNode tnPayItemNumber in tnBridge.Nodes)
                {
                    foreach (TreeNode tnStandardNumber in tnPayItemNumber.Nodes)
                    {
                        if (tnStandardNumber.Checked)
                        {
                            rv.Add(tnStandardNumber.Text);
                        }
                    }
                }
            }                        
            return rv;
        }

        /// <summary>
        /// Stops at the first file that cannot be deleted and reports the temp folder. File.Delete
        /// does not throw for a file that does not exist, so failed downloads do not stop the
        /// cleanup.
        /// </summary>
        private void DeleteTemporaryPDFFiles(List<string> pdfFilenameList)
        {
            try
            {
                foreach (string filename in pdfFilenameList)
                    File.Delete(filename);
            }
            catch (Exception error)
            {
                MessageBox.Show("Unable to delete temporary standards pdf files located at: " + Path.GetTempPath() + "\n" + error.Message);
            }
        }

        #region events
        private void Wc_DownloadFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            lblStatus.Text = "Download complete";
        }
        private void WcOnDownloadProgressChanged(object sender, System.Net.DownloadProgressChangedEventArgs downloadProgressChangedEventArgs)
        {
        }

        #endregion

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Every bridge node gets an entry, even if nothing under it is checked. MergePDFs later
        /// skips the empty entries. Keys are unique because bridge nodes come from dictionary keys
        /// or from Add Bridge, which checks for duplicates.
        /// </summary>
        private void BuildBridgePDFList(TriStateTreeView triStateTreeView)
        {
            bridgePDFList = new Dictionary<string, List<string>>();
            foreach (TreeNode tnbridgeNumber in triStateTreeView.Nodes)
            {
                List<string> bridgeValue = new List<string>();
                KeyValuePair<string, List<string>> kvp = new KeyValuePair<string, List<string>>(tnbridgeNumber.Text, bridgeValue);
                RecurseTreeView(tnbridgeNumber, kvp);
                bridgePDFList.Add(kvp.Key, kvp.Value);
            }
        }

        /// <summary>
        /// KeyValuePair is a struct, but its Value is a reference to the same list that
        /// BuildBridgePDFList stores, so the items added here end up in bridgePDFList. Each checked
        /// standard text is added once per bridge.
        /// </summary>
        private void RecurseTreeView(TreeNode bridgeNode, KeyValuePair<string, List<string>> kvp)
        {
            foreach (TreeNode payItemNode in bridgeNode.Nodes)
            {
                foreach (TreeNode tn in payItemNode.Nodes)
                {
                    if (tn.Checked == true)
                    {
                        int indx = 0;
                        string stdNumber = "";
                        indx = tn.Name.IndexOf(":");
                        if (indx >= 0)
                        {
                            stdNumber = tn.Name.Substring(0, indx);
                        }
                        else
                        {
                            stdNumber = tn.Name;
                        }
                        if (!kvp.Value.Contains(tn.Text))
                        {
                            kvp.Value.Add(tn.Text);
                        }
                    }
                }
            }
        }

        
        /// <summary>
        /// For each bridge with at least one checked standard, writes "&lt;bridge&gt;.pdf" and
        /// "&lt;bridge&gt;.txt" into targetPdfFolder. The text file is written even when the PDF
        /// failed. The method returns false if any bridge PDF failed, and uses nothing but its
        /// arguments.
        /// </summary>
        public static bool MergePDFs(Dictionary<string, List<string>> bridgePDFList, List<StructuresStandard> standardsList, string targetPdfFolder, 
                                        IEnumerable<string> fileNames, List<string> prependPDFFilenames, List<string> appendPDFFilenames,
                                        string crosswalkPath, bool IncludeCrosswalk = false)
        {            
            bool passed = true;
            foreach (KeyValuePair<string, List<string>> kvp in bridgePDFList)
            {
                if (kvp.Value.Count != 0)
                {
                    if (!CreateBridgePDF(kvp, targetPdfFolder, fileNames, prependPDFFilenames, appendPDFFilenames, crosswalkPath, IncludeCrosswalk))
                        passed = false;
                    CreateStandardNumberTextFile(kvp, standardsList, targetPdfFolder, fileNames, IncludeCrosswalk);
                }
            }
            return passed;
        }

        /// <summary>
        /// Assembles one bridge PDF from three parts in a fixed order. The crosswalk from the temp
        /// folder comes first if requested, then the standards in sorted text order, then any back
        /// files present in the temp folder. On an exception it returns false and leaves whatever
        /// was written so far; the document is closed in finally in both cases.
        /// </summary>
        public static bool CreateBridgePDF(KeyValuePair<string, List<string>> kvp, string pdfFolderName, 
                                            IEnumerable<string> fileNames, 
                                            List<string> prependPDFFilenames, List<string> appendPDFFilenames,
                                            string crosswalkPath, bool includeCrossWalk = false)
        {
            bool passed = true;
            string pdfBridgeFilename = pdfFolderName + "\\" + kvp.Key + ".pdf";
            // The prefix is stripped from the whole path, so "BRIDGE: 12" becomes
            // "<folder>\12.pdf". FileMode.Create overwrites an existing file of that name.
            pdfBridgeFilename = pdfBridgeFilename.Replace(bridgeNodePrefix, "");
            // Sorts the shared list in place. The text file written next for the same bridge sees
            // the same order.
            kvp.Value.Sort();
            //attempt to create the pdf file, must be able to foreach it in "kvp.Value"
            using (FileStream stream = new FileStream(pdfBridgeFilename, FileMode.Create))
            {                
                Document doc = new iTextSharp.text.Document();
                PdfCopy pdf = new PdfCopy(doc, stream);
                iTextSharp.text.pdf.PdfReader reader = null;
                List<string> fileNameList = new List<string>();
                fileNameList.AddRange(kvp.Value);
                try
                {
                        doc.Open();
                        if (prependPDFFilenames.Count >= 0)
                        {
                            if (includeCrossWalk == true)
                            {
                                reader = new iTextSharp.text.pdf.PdfReader(Path.GetTempPath() + "crosswalk.pdf");
                                pdf.AddDocument(reader);
                                reader.Close();
                            }
                        }
                        foreach (string stdNumber in fileNameList)
                        {
                            // A standard whose downloaded file cannot be found returns "" and is
                            // left out of the PDF without an error.
                            string stdPDFFilename = GetStandardPDFFilename(stdNumber, fileNames);
                            if (stdPDFFilename != "")
                            {
                                reader = new iTextSharp.text.pdf.PdfReader(stdPDFFilename);
                                pdf.AddDocument(reader);
                                reader.Close();
                            }                            
                        }
                        foreach (string appendPDFFilename in appendPDFFilenames)
                        {
                            // Back files are matched by file name only in the temp folder, the
                            // same place downloadPDFFiles saved them.
                            string appendTempFilename = Path.GetTempPath() + Path.GetFileName(appendPDFFilename);
                            if (File.Exists(appendTempFilename))
                            {
                                reader = new iTextSharp.text.pdf.PdfReader(appendTempFilename);
                                pdf.AddDocument(reader);
                                reader.Close();
                            }
                        }
                }
                catch(Exception err)
                {
                    passed = false;
                    if (reader != null)
                    {
                        reader.Close();
                    }
                }
                finally
                {
                    if (doc != null)
                    {
                        doc.Close();
                    }
                }
            }
            return passed;
        }
        /// <summary>
        /// Writes "&lt;bridge&gt;.txt" with one line per checked standard in sorted order. When the
        /// crosswalk is included, a fixed Crosswalk line goes first and each standard is rewritten
        /// by getLegacyStandardNumber to show its legacy number. Otherwise the node text is written
        /// as it is. The file is overwritten.
        /// </summary>
        public static void CreateStandardNumberTextFile(KeyValuePair<string, List<string>> kvp, List<StructuresStandard> standardslist, string pdfFolderName, IEnumerable<string> fileNames, bool IncludeCrosswalk = false)
        {
            string pdfBridgeFilename = pdfFolderName + "\\" + kvp.Key + ".txt";
            pdfBridgeFilename = pdfBridgeFilename.Replace(bridgeNodePrefix, "");
            kvp.Value.Sort();
            List<string> standardFileNameList = new List<string>();
            if (IncludeCrosswalk)
            {
                standardFileNameList.Add("Crosswalk:         Standard Number Index Crosswalk");
            }
            foreach (string item in kvp.Value)
            {
                if (!standardFileNameList.Contains(item))
                {
                    if (IncludeCrosswalk)
                    {
                        standardFileNameList.Add(getLegacyStandardNumber(standardslist, item));                        
                    }
                    else
                    {
                        standardFileNameList.Add(item);
                    }
                }
            }
            using (StreamWriter sw = new StreamWriter(pdfBridgeFilename, false))
            {
                foreach (string standard in standardFileNameList)
                {
                    sw.WriteLine(standard.ToString());
                }
            }
        }

        /// <summary>
        /// Uses the first seven characters of the node text as the standard number and searches the
        /// standards, then each standard's goes-with list. On a match it returns "number: (legacy)
        /// description"; otherwise it returns the input unchanged. Text shorter than seven
        /// characters makes Substring throw ArgumentOutOfRangeException.
        /// </summary>
        public static string getLegacyStandardNumber(List<StructuresStandard> standardslist,string incomingStandardNumber)
        {
            string identifier = incomingStandardNumber.Substring(0, 7);
                //look thru current standards
                foreach (StructuresStandard ss in standardslist)
                {
                    if (ss.standardNumber == identifier)
                    {
                        return identifier + ": (" + ss.legacyStandardNumber + ") " + ss.standardDescription;
                    }
                    //look thru goesWithStandards in current standards                    
                    foreach (StructuresStandard gws in ss.goesWithStandards)
                    {
                        if (gws.standardNumber == identifier)
                        {
                            return identifier + ": (" + gws.legacyStandardNumber + ") " + gws.standardDescription;
                        }
                    }
                }
                return incomingStandardNumber;
        }
        /// <summary>
        /// Takes the string using bridgeNumber: standardNumber nomenclature, and returns the standardnumber only
        /// </summary>
        /// <param name="stdNumber"></param>
        /// <param name="fileNames"></param>
        /// <returns></returns>
        public static string GetStandardPDFFilename(string stdNumber, IEnumerable<string> fileNames)
        {
            // Reduced to the text before the first ':'. Text with no colon gives an empty number,
            // which every path contains, so the first existing file is returned.
            stdNumber = GetStandardNumber(stdNumber);
            foreach (string filename in fileNames)
            {
                // Matching is by substring, so a number that occurs inside an earlier file's name
                // matches that file.
                if (filename.Contains(stdNumber))
                {
                    try
                    {
                        filename.Replace("\\\\", "");
                        FileInfo fileInfo = new FileInfo(filename);
                        if (fileInfo.Exists)
                            return filename;
                    }
                    catch
                    {
                        return "";
                    }
                }
            }
            return "";
        }
        /// <summary>
        /// Returns the text before the first ':' when the colon is not the first character, so
        /// "12345: Deck" gives "12345". With no colon, or a leading colon, the result is empty.
        /// </summary>
        public static string GetStandardNumber(string strNumber)
        {
            //returns with bridgeNumber: <empty> if not found
            int bridgeIndex = strNumber.IndexOf(":");
            int pathPositionIndex = strNumber.LastIndexOf("\\");
            int pdfIndex = strNumber.ToLower().LastIndexOf(".pdf");
            if (bridgeIndex > 0)
            {
                return strNumber.Substring(0, bridgeIndex);                
            }
            return string.Empty;
        }

        /// <summary>
        /// Concatenates every given PDF, in order, into targetPdf, overwriting it. It returns false
        /// when any file cannot be read or added, and the bridgeList argument is not read.
        /// </summary>
        public static bool MergePDFs(Dictionary<string, List<PayItem>> bridgeList, IEnumerable<string> fileNames, string targetPdf)
        {
            bool passed = true;
            using (FileStream stream = new FileStream(targetPdf, FileMode.Create))
            {
                iTextSharp.text.Document doc = new iTextSharp.text.Document();
                PdfCopy pdf = new PdfCopy(doc, stream);
                iTextSharp.text.pdf.PdfReader reader = null;
                try
                {
                    doc.Open();
                    foreach (string file in fileNames)
                    {
                        reader = new iTextSharp.text.pdf.PdfReader(file);
                        pdf.AddDocument(reader);
                        reader.Close();
                    }
                }
                catch (Exception err)
                {
                    passed = false;
                    if (reader != null)
                    {
                        reader.Close();
                    }
                }
                finally
                {
                    if (doc != null)
                    {
                        doc.Close();
                    }
                }
            }
            return passed;
        }

        private void textBoxPayItemFile_TextChanged(object sender, EventArgs e)
        {
            validateData();
        }

        private void textBoxPDFFilename_TextChanged(object sender, EventArgs e)
        {
            validateData();
        }

        /// <summary>
        /// Process is disabled first and re-enabled only when the output folder box names a folder
        /// that exists and validURI is true. A malformed path makes DirectoryInfo throw; the
        /// exception is swallowed and the button stays disabled. The pay item file is not checked
        /// here.
        /// </summary>
        private void validateData()
        {
            buttonProcess.Enabled = false;            

            if (textBoxPDFFilename.Text == "")
            {

            }
            else
            {
                try
                {
                    DirectoryInfo directoryInfo = new DirectoryInfo(textBoxPDFFilename.Text);
                    if (directoryInfo.Exists && this.validURI)
                    {
                        buttonProcess.Enabled = true;
                    }
                    else
                    {
                        buttonProcess.Enabled = false;
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Three checks run in order: a network interface is up, a bridge is at least partly
        /// selected, and then the download and merge start. FileInfo throws on a malformed folder
        /// path, which is reported here. downloadPDFFiles reads the folder from the text box
        /// itself.
        /// </summary>
        private void buttonProcess_Click(object sender, EventArgs e)
        {
            if (NetworkInterface.GetIsNetworkAvailable())
            {
                if (treeViewNodesSelected())
                {
                    try
                    {
                        FileInfo fileInfo = new FileInfo(textBoxPDFFilename.Text);
                        downloadPDFFiles(fileInfo.FullName);
                    }
                    catch (Exception error)
                    {
                        MessageBox.Show("Output pdf file error: \n" + error.Message);
                    }
                }
                else
                {
                    MessageBox.Show("No standards are selected to be included in project");
                }
            }
            else
            {
                MessageBox.Show("No network detected, please check your network connection and try again");
            }
        }

        /// <summary>
        /// Looks only at top-level bridge nodes and counts state image index 1 or 2 as selected.
        /// Standard nodes are not inspected.
        /// </summary>
        private bool treeViewNodesSelected()
        {
            bool checkBoxChecked = false;
            foreach (TreeNode node in triStateTreeView.Nodes)
            {
                if (node.StateImageIndex == 1 || node.StateImageIndex == 2)
                {
                    checkBoxChecked = true;
                }
            }
            return checkBoxChecked;
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            //file requested is a folder, not a file
            FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
            if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
            {
                textBoxPDFFilename.Text = folderBrowserDialog.SelectedPath;
            }

        }

        /// <summary>
        /// Only the top-level bridge nodes are set here. getPDFDownloadList later reads the Checked
        /// flags of the standard nodes.
        /// </summary>
        private void btnSelectAll_Click(object sender, EventArgs e)
        {
            foreach (TreeNode bridgeNode in triStateTreeView.Nodes)
            {
               bridgeNode.Checked = true;
            }
        }

        private void btnSelectNone_Click(object sender, EventArgs e)
        {
            foreach (TreeNode bridgeNode in triStateTreeView.Nodes)
            {
                bridgeNode.Checked = false;
            }
        }

        private void btnExpandAll_Click(object sender, EventArgs e)
        {
            if (triStateTreeView.Nodes.Count > 0)
            {
                triStateTreeView.ExpandAll();
                triStateTreeView.Nodes[0].EnsureVisible();
            }
        }

        /// <summary>
        /// Collapses everything and then re-expands the bridges, so pay items stay visible while
        /// their standards are hidden.
        /// </summary>
        private void btnShrinkAll_Click(object sender, EventArgs e)
        {
            if (triStateTreeView.Nodes.Count > 0)
            {
                triStateTreeView.CollapseAll();
                foreach (TreeNode tn in triStateTreeView.Nodes)
                {
                    tn.Expand();
                }
                triStateTreeView.Nodes[0].EnsureVisible();
            }
        }

        /// <summary>
        /// Does nothing until a pay item file or a bridge has filled bridgeList. If a bridge node
        /// is selected, its number is filled into the dialog beforehand; the literal "BRIDGE:" plus
        /// Trim gives the same number that bridgeNodePrefix would.
        /// </summary>
        private void btnAddStandard_Click(object sender, EventArgs e)
        {
            if (bridgeList.Count > 0)
            {
                FormAddStandard customStandards = new FormAddStandard(bridgeList, standardNumberDescriptionList);
                TreeNode tn = triStateTreeView.SelectedNode;
                string bridgeNumber = "";
                if (tn != null)
                {
                    if (tn.Text.StartsWith("BRIDGE:"))
                    {
                        bridgeNumber = tn.Text.Replace("BRIDGE:", "").Trim();
                        customStandards.comboBoxBridge.Text = bridgeNumber;
                    }
                }
                customStandards.ShowDialog();
                if (customStandards.DialogResult == System.Windows.Forms.DialogResult.OK)
                {
                    AddStandardToBridgeList(customStandards.comboBoxBridge.Text, customStandards.listBoxAddStandard, bridgeList);
                }
            }
        }

        /// <summary>
        /// Rebuilds the tree from bridgeList, which keeps user-added bridges and pay items.
        /// buildTreeview unchecks every bridge, so earlier selections are lost.
        /// </summary>
        private void checkBoxShowEmptyPayitems_CheckStateChanged(object sender, EventArgs e)
        {
            triStateTreeView.Nodes.Clear();
            buildTreeview(triStateTreeView.Nodes, bridgeList);
        }

        /// <summary>
        /// Hooked to NodeMouseClick. Only a right-click on a bridge node selects that node and
        /// opens the context menu at the click point; other clicks are ignored.
        /// </summary>
        private void triStateTreeView_MouseDown(object sender, TreeNodeMouseClickEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // Check if clicked node exists.
                if (e.Node != null)
                {
                    //only if we right-click a Bridge, will the "add standard" menu item come up
                    if (e.Node.Text.StartsWith(bridgeNodePrefix))
                    {
                        // Select the node we right-clicked on.
                        triStateTreeView.SelectedNode = e.Node;
                        //and pop up a dialog to add a standard
                        contextMenuStripAddStandard.Show(triStateTreeView, e.Location);
                    }

                }
            }

        }

        /// <summary>
        /// Relies on SelectedNode being the bridge that the right-click handler selected just
        /// before it showed this menu.
        /// </summary>
        private void addStandardToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string bridgeNumber = "";
            TreeNode tn = triStateTreeView.SelectedNode;            
            FormAddStandard customStandards = new FormAddStandard(bridgeList, standardNumberDescriptionList);
            bridgeNumber = tn.Text.Replace(bridgeNodePrefix, "").Trim();
            customStandards.comboBoxBridge.Text = bridgeNumber;
            customStandards.ShowDialog();
            if (customStandards.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                AddStandardToBridgeList(customStandards.comboBoxBridge.Text, customStandards.listBoxAddStandard, bridgeList);
            }
        }

        /// <summary>
        /// Adds the standards selected in the dialog to the bridge's single custom pay item,
        /// creating that pay item the first time. A bridge number not found in bridgeList changes
        /// nothing. The pay item list is the same object stored in bridgeList, so the changes
        /// persist. If nothing is selected, a new custom pay item is still added with an empty list
        /// and gets no tree node.
        /// </summary>
        private void AddStandardToBridgeList(string bridgeNumber, ListBox listBoxCustomStandards, SortedDictionary<string, List<PayItem>> bridgeList)
        {
                foreach (KeyValuePair<string, List<PayItem>> kvPair in bridgeList)
                {
                    if (kvPair.Key == bridgeNumber)
                    {
                        KeyValuePair<string, List<PayItem>> addStandardPayItem = kvPair;
                        List<PayItem> payItemList = addStandardPayItem.Value;
                        //look for existing payitems with the custom number
                        bool payItemFound = false;
                        PayItem existingPayItem = null;
                        foreach (var tpayItem in payItemList)
                        {
                            if (tpayItem.payItemNumber == CustomPayitemString)
                            {                                
                                payItemFound = true;
                                existingPayItem = tpayItem;
                                break;
                            }
                        }
                        //has this "user_added_standards" pay item been created previously
                        if (payItemFound)
                        {                            
                            //add current new standard to current custom pay item
                            if (listBoxCustomStandards.SelectedItems.Count > 0)
                            {                                
                                foreach (var customStandard in listBoxCustomStandards.SelectedItems)
                                {
                                    // The data list is not checked for duplicates, so choosing a
                                    // standard again adds a second entry. InsertCustomStandardNode
                                    // still keeps a single tree node for it.
                                    StructuresStandard ss = new StructuresStandard(CustomPayitemString, customStandard.ToString(), string.Empty, CustomStandardDescription);
                                    existingPayItem.standardsList.Add(ss);
                                    InsertCustomStandardNode(bridgeNumber, customStandard.ToString());
                                }
                            }
                        }
                        else
                        {
                            //create new bridge standards pay item - no custom payitems exist (user_added_standards)
                            PayItem payItem = new PayItem();
                            payItem.payItemBridgeNumber = bridgeNumber;
                            payItem.payItemDescription = CustomPayitemDescription;
                            payItem.payItemNumber = CustomPayitemString;
                            payItem.standardsList = new List<StructuresStandard>();
                            //add new custom standards, check if any are selected
                            if (listBoxCustomStandards.SelectedItems.Count > 0)
                            {
                                foreach (var customStandard in listBoxCustomStandards.SelectedItems)
                                {
                                    StructuresStandard ss = new StructuresStandard(payItem.payItemNumber, customStandard.ToString(), string.Empty, CustomStandardDescription);
                                    payItem.standardsList.Add(ss);
                                    InsertCustomStandardNode(bridgeNumber, customStandard.ToString());
                                }
                            }
                            payItemList.Add(payItem);
                        }
                    }
                }
        }


        /// <summary>
        /// Left-pads each number with zeros to five characters; "12" becomes "00012" and longer
        /// values are kept. The result is a new array, and the input is not changed.
        /// </summary>
        private string[] FormatStandardNumberText(string[] incomingStandNumbers)
        {
            string[] outgoingStandNumbers = new string[incomingStandNumbers.Length];
            for (int i = 0; i < incomingStandNumbers.Length; i++)
            {
                outgoingStandNumbers[i] = incomingStandNumbers[i].PadLeft(5,'0');
            }
            return outgoingStandNumbers;
        }

        /// <summary>
        /// Adds a custom standard node under the bridge's custom pay item node, creating that pay
        /// item node if needed, and checks the new nodes. Bridges and existing standards are
        /// matched with StartsWith. Bridge 1 also matches a node for bridge 12, and standard 123
        /// counts as already present when 12345 is.
        /// </summary>
        private void InsertCustomStandardNode(string bridgeNumber, string standardNumber)
        {
            foreach (TreeNode tn in triStateTreeView.Nodes)
            {
                if (tn.Text.StartsWith(bridgeNodePrefix + bridgeNumber))
                {
                    TreeNode tnPayItem = new TreeNode();
                    TreeNode tnPayItemStandard = new TreeNode();
                    //has the payitem already been added?
                    bool foundCustomPayItem = false;
                    bool foundCustomStandard = false;
                    foreach (TreeNode tnPayitemNumber in tn.Nodes)
                    {
                        if (tnPayitemNumber.Text.StartsWith(CustomPayitemString))
                        {
                            foundCustomPayItem = true;
                            tnPayItem = tnPayitemNumber;
                            foreach (TreeNode tnCustomStandard in tnPayitemNumber.Nodes)
                            {
                                if (tnCustomStandard.Text.StartsWith(standardNumber))
                                {
                                    foundCustomStandard = true;
                                    tnPayItemStandard = tnCustomStandard;
                                }
                            }
                        }
                    }
                    if (!foundCustomPayItem)
                    {
                        //need to add the payitem and the standard
                        tnPayItem.Text = CustomPayitemString + ": " + CustomPayitemDescription;
                        tnPayItem.Name = tnPayItem.Text;
                        tn.Nodes.Add(tnPayItem);
                        tnPayItem.NodeFont = new Font(triStateTreeView.Font, FontStyle.Bold);
                        tnPayItem.ForeColor = Color.DarkSeaGreen;
                        tnPayItem.Checked = true;
                        // The pay item node was checked after it was added, so the bridge's
                        // tri-state display is refreshed from its children.
                        triStateTreeView.UpdateParentState(tnPayItem);
                        triStateTreeView.Update();
                    }
                    if (!foundCustomStandard)
                    {
                        // For standard 12345 the node reads "12345: User added standard". The text
                        // before the colon is what the download step turns into a file name.
                        tnPayItemStandard.Text = standardNumber + ": " + CustomStandardDescription;
                        tnPayItemStandard.Name = tnPayItemStandard.Text;
                        tnPayItem.Nodes.Add(tnPayItemStandard);
                        tnPayItemStandard.Checked = true;
                    }
                    triStateTreeView.Update();
                }
            }
        }

        private void buttonLegend_Click(object sender, EventArgs e)
        {
            ShowLegend();
        }

        /// <summary>
        /// Opens the legend as a modeless window owned by this form.
        /// </summary>
        private void ShowLegend()
        {
            formLegend legend = new formLegend();
            legend.Show(this);
        }

        /// <summary>
        /// Changing the year picks a new base URL and may change validURI through setCurrentUri.
        /// </summary>
        private void comboBoxYear_SelectedIndexChanged(object sender, EventArgs e)
        {
            uri1 = setCurrentUri(yearURIList);           

        }

        /// <summary>
        /// A new bridge number gets an empty pay item list and a bridge node at the end of the
        /// tree. A number already in bridgeList is ignored without a message. The next rebuild of
        /// the tree moves the bridge into sorted order.
        /// </summary>
        private void buttonAddBridge_Click(object sender, EventArgs e)
        {
            FormAddBridge formAddBridge = new FormAddBridge();
            if (formAddBridge.ShowDialog() == DialogResult.OK)
            {
                if (!bridgeList.ContainsKey(formAddBridge.textBoxBridgeNumber.Text))
                { 
                TreeNode tnbridgeNumber = new TreeNode(bridgeNodePrefix + formAddBridge.textBoxBridgeNumber.Text);
                tnbridgeNumber.StateImageIndex = 1;
                tnbridgeNumber.NodeFont = new Font(triStateTreeView.Font, FontStyle.Bold | FontStyle.Underline);
                this.triStateTreeView.Nodes.Add(tnbridgeNumber);
                tnbridgeNumber.Text = tnbridgeNumber.Text;
                List<PayItem> pil = new List<PayItem>();
                bridgeList.Add(formAddBridge.textBoxBridgeNumber.Text, pil);
                }
                //adding a bridge should not open a new standard windows -no, causes too much hassle
            }
        }

        private void button1_Click(object sender, EventArgs e)
        {
                SerializeTreeView();
        }

        private void SerializeTreeView()
        {
            TreeViewXML tvx = new TreeViewXML();
            foreach (TreeNode tn in triStateTreeView.Nodes)
            {                
            }
        }

        private void button2_Click(object sender, EventArgs e)
        {
            populateTreeview();
        }

        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void legendToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ShowLegend();
        }

        /// <summary>
        /// Shows the help location from settings in the help form's browser, as a modeless window.
        /// </summary>
        private void viewHelpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            frmHelp frmHelpObj = new frmHelp();
            frmHelpObj.webBrowser1.Navigate(helpFilePath);
            frmHelpObj.Show();
        }

        /// <summary>
        /// Switching between the first and second half of the year moves the lookup to the
        /// neighbouring fiscal year, so uri1 and validURI are recomputed.
        /// </summary>
        private void comboBoxMonth_SelectedIndexChanged(object sender, EventArgs e)
        {
            uri1 = setCurrentUri(yearURIList);            
        }
    }
}
