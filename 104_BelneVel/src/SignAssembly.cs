/*
 * Models a sign assembly as a set of panels, an optional post and a structure string, and raises
 * change notifications for binding. XMLSave builds an XML document from the panels, the post and
 * the current global label settings in Properties.Settings.Default, then writes it to a path the
 * user picks. XMLOpen checks a file with IsValidXML before reading it. It rebuilds panels and
 * post, works out Structure from what was found, and can optionally copy the file's label settings
 * back into Properties.Settings.Default. Copy duplicates the assembly by calling Copy on each
 * panel and on the post.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Forms;
using System.Xml.Linq;

namespace BelneVel
{
    public class SignAssembly : INotifyPropertyChanged
    {
        /// <summary>
        /// Raises no change notification; in the code shown it is set only by Copy.
        /// </summary>
        private DateTime createdTime;
        public DateTime CreatedTime
        {
            get { return createdTime; }
            set { createdTime = value; }
        }

        /// <summary>
        /// The Area notification hooked in the constructor is attached to this instance; a
        /// collection assigned through the setter carries no such handler and raises no Panels
        /// notification.
        /// </summary>
        private ObservableCollection<SignPanel> panels = new ObservableCollection<SignPanel>();
        public ObservableCollection<SignPanel> Panels
        {
            get { return panels; }
            set { panels = value; }
        }

        /// <summary>
        /// The constructor fills this field directly with an empty post, so Post is not null unless
        /// it is assigned null through the setter.
        /// </summary>
        private SignPost post;
        public SignPost Post
        {
            get { return post; }
            set
            {
                post = value;
                NotifyPropertyChanged("Post");
            }
        }

        private string structure;
        public string Structure
        {
            get { return structure; }
            // Keeps combined in step with the string: combined becomes true only for
            // PanelAndPostCombined and false for every other value, including null.
            set
            {
                structure = value;
                combined = structure == PanelAndPostCombined;
                NotifyPropertyChanged("Structure");
            }
        }

        private bool combined;
        /// <summary>
        /// The setter does not change structure, so the two can disagree; XMLOpen sets this from
        /// the file and then derives structure from it.
        /// </summary>
        public bool Combined
        {
            get { return combined; }
            set { combined = value; }
        }

        /// <summary>
        /// Each flag compares the field with one constant, so at most one is true, and all are
        /// false when structure is null or any other string; none of them raises its own
        /// notification.
        /// </summary>
        public bool IsPanelAndPost => structure == PanelAndPost;
        public bool IsPanelOnly => structure == PanelOnly;
        public bool IsPanelAndPostCombined => structure == PanelAndPostCombined;
        public bool IsPostOnly => structure == PostOnly;

        private string displayName;
        public string DisplayName
        {
            get { return displayName; }
            set
            {
                displayName = value;
                NotifyPropertyChanged("DisplayName");
            }
        }

        private string name;
        public string Name
        {
            get { return name; }
            set
            {
                name = value;
                NotifyPropertyChanged("Name");
            }        
        }

        /// <summary>
        /// Sums the Area of every panel, so an empty collection gives 0; only adding or removing
        /// panels raises the Area notification, not changes inside a panel.
        /// </summary>
        public double Area
        {
            get
            {
                double area = 0;
                foreach (SignPanel sp in panels)
                    area += sp.Area;
                return area;
            }
        }

        /// <summary>
        /// For each row 0 to 4, sums back panels (Front false) and front panels separately and
        /// keeps the largest sum. For example, row 0 front widths 2 and 3 give 5 and row 1 back
        /// width 4 gives 4, so the result is 5. Panels in other rows are ignored, and on an
        /// exception the property returns 0.
        /// </summary>
        public double Width
        {
            get
            {
                double max = 0;
                double w;
                try
                {
                    for (int i = 0; i < 5; i++)
                    {
                        w = 0;
                        foreach (SignPanel panel in panels.Where(a => a.Row == i && a.Front == false))
                            w += panel.Width;
                        if (max < w)
                            max = w;
                        w = 0;
                        // Ordering by Column does not change the sum.
                        foreach (SignPanel panel in panels.Where(a => a.Row == i && a.Front == true).OrderBy(a => a.Column))
                            w += panel.Width;
                        if (max < w)
                            max = w;
                    }

                    return max;
                }
                catch (Exception ex)
                { Console.WriteLine("SignAssembly - Width: " + ex.Message); }

                return 0;
            }
        }

        /// <summary>
        /// These exact strings are the values Structure is compared against; matching is
        /// case-sensitive and ordinal.
        /// </summary>
        public const string PanelAndPost = "Panel and Post";
        public const string PanelOnly = "Panel Only";
        public const string PanelAndPostCombined = "Panel and Post Combined";
        public const string PostOnly = "Post Only";

        /// <summary>
        /// Adding or removing panels raises a change for Area, so bound views refresh the total.
        /// </summary>
        public SignAssembly()
        {
            post = new SignPost();
            try
            { Panels.CollectionChanged += (s, e) => NotifyPropertyChanged("Area"); } // listen for collection changes (add and remove)
            catch (Exception ex)
            { Console.WriteLine("SignAssembly - SignAssembly: " + ex.Message); }
        }

        /// <summary>
        /// Writes a Sign Assembly to an XML File.
        /// </summary>
        ///<param name="assembly">the assembly to write to XML</param>
        public static void XMLSave(SignAssembly assembly)
        {
            // The whole document is built in memory before the dialog opens, so a cancel writes
            // nothing.
            try
            {
                XDocument doc = new XDocument();

                XElement sign = new XElement("Assembly");
                doc.Add(sign);

                XElement panels = new XElement("Panels");
                sign.Add(panels);

                // Child element names here are the names IsValidXML requires and XMLOpen reads
                // back.
                foreach (SignPanel panel in assembly.panels)
                {
                    XElement newpanel = new XElement("Panel");
                    panels.Add(newpanel);
                    newpanel.Add(new XElement("Front", panel.Front));
                    newpanel.Add(new XElement("BlockLibrary", panel.BlockLibrary));
                    newpanel.Add(new XElement("BlockName", panel.BlockName));
                    newpanel.Add(new XElement("PanelDescription", panel.PanelDescription));
                    newpanel.Add(new XElement("Location", panel.Location));
                    newpanel.Add(new XElement("Application", panel.Application));
                    newpanel.Add(new XElement("PanelClass", panel.PanelClass));
                    newpanel.Add(new XElement("PanelName", panel.PanelName));
                    newpanel.Add(new XElement("PanelSize", panel.PanelSize));
                    newpanel.Add(new XElement("State", panel.State));
                    newpanel.Add(new XElement("PayName", panel.PayName));
                    newpanel.Add(new XElement("PayItem", panel.PayItem));

                    XElement fields = new XElement("Fields");
                    newpanel.Add(fields);
                    // Only used slots among indices 0 to 5 are written, as Field0 to Field5, so
                    // FieldsUsed and Fields need at least six entries; XMLOpen recovers the index
                    // from the last character of the name.
                    for (int fieldIndex = 0; fieldIndex < 6; fieldIndex++)
                        if (panel.FieldsUsed[fieldIndex])
                            fields.Add(new XElement("Field" + fieldIndex, panel.Fields[fieldIndex]));
                }
                // The Post section, including the Combined flag, is written only when the post has
                // a non-blank PayName; otherwise XMLOpen finds no Post and loads the assembly as
                // Panel Only.
                if (!string.IsNullOrWhiteSpace(assembly.Post.PayName))
                {
                    XElement post = new XElement("Post");
                    sign.Add(post);
                    post.Add(new XElement("Installation", assembly.Post.Installation));
                    post.Add(new XElement("Mounting", assembly.Post.Mounting));
                    post.Add(new XElement("State", assembly.Post.State));
                    post.Add(new XElement("SignType", assembly.Post.SignType));
                    post.Add(new XElement("Option", assembly.Post.Option));
                    post.Add(new XElement("PayItem", assembly.Post.PayItem));
                    post.Add(new XElement("PayName", assembly.Post.PayName));
                    post.Add(new XElement("BlockName", assembly.Post.BlockName));
                    post.Add(new XElement("Combined", assembly.Combined));
                }

                // The Label section records the current global settings, not data from the
                // assembly; XMLOpen restores them only when loadSettings is true.
                XElement label = new XElement("Label");
                sign.Add(label);
                XElement general = new XElement("General");
                label.Add(general);
                general.Add(new XElement("Shapes", Properties.Settings.Default.userAddLabelShapes));
                general.Add(new XElement("Group", Properties.Settings.Default.userGroupPanels));
                general.Add(new XElement("Drag", Properties.Settings.Default.userLabelDrag));
                general.Add(new XElement("Style", Properties.Settings.Default.userLabelTextStyle));
                XElement panel2 = new XElement("Panel");
                label.Add(panel2);
                panel2.Add(new XElement("Name", Properties.Settings.Default.userLabelPanelName));
                panel2.Add(new XElement("Size", Properties.Settings.Default.userLabelPanelSize));
                panel2.Add(new XElement("State", Properties.Settings.Default.userLabelPanelState));
                panel2.Add(new XElement("Layer", Properties.Settings.Default.userLabelPanelLayer));
                // Doubles passed to XElement are written in XmlConvert form, which XMLOpen reads
                // back with the invariant culture.
                panel2.Add(new XElement("Spacing", Properties.Settings.Default.userLabelPanelSpacing));
                XElement post2 = new XElement("Post");
                label.Add(post2);
                post2.Add(new XElement("PayItem", Properties.Settings.Default.userLabelPostPayItem));
                post2.Add(new XElement("Station", Properties.Settings.Default.userLabelPostStation));
                post2.Add(new XElement("State", Properties.Settings.Default.userLabelPostState));
                post2.Add(new XElement("Layer", Properties.Settings.Default.userLabelPostLayer));
                post2.Add(new XElement("Spacing", Properties.Settings.Default.userLabelPostSpacing));

                // The dialog opens in the userBrowse folder, and any result other than OK returns
                // without saving.
                SaveFileDialog saveFileDialog = new SaveFileDialog();
                saveFileDialog.Title = "Save Assembly";
                saveFileDialog.DefaultExt = ".xml";
                saveFileDialog.Filter = "XML |*.xml";
                saveFileDialog.AddExtension = true;
                saveFileDialog.InitialDirectory = Properties.Settings.Default.userBrowse;
                DialogResult result = saveFileDialog.ShowDialog();
                if (result != DialogResult.OK)
                    return;
                doc.Save(saveFileDialog.FileName);
            }
            catch (Exception ex)
            { Common.LogUtility.Log("SignAssembly - XMLSave: " + ex.Message); }
        }

        /// <summary>
        /// Reads in a Sign Assembly XML file and attempts to return a new Sign Assembly.
        /// </summary>
        /// <param name="fileName">XML File</param>
        /// <param name="loadSettings">Load label settings from file</param>
        /// <returns></returns>
        public static SignAssembly XMLOpen(string fileName, bool loadSettings)
        {
            try
            {
                // Everything is read into this new instance, and any failure returns null instead
                // of a partly built assembly.
                SignAssembly builder = new SignAssembly();

                // Takes the text after the last backslash and drops its last four characters. For
                // example, "C:\Signs\Stop.xml" gives "Stop.xml" and then "Stop". A name shorter
                // than four characters makes Substring throw, which is caught below and returns
                // null.
                string name = fileName.Substring(fileName.LastIndexOf('\\') + 1); // file name to display name
                name = name.Substring(0, name.Length - 4);
                builder.Name = name;
                // Name goes through its setter and notifies; displayName is set on the field and
                // does not notify.
                builder.displayName = name;

                XDocument doc = null;
                // A load or parse failure returns null without logging.
                try
                { doc = XDocument.Load(fileName); }
                catch { return null; }

                // Validation runs before any reads, so the required panel elements below are known
                // to exist.
                if (!IsValidXML(doc))
                    return null;

                XElement assembly = doc.Root;
                if (assembly == null) 
                    return null;

                XElement panels = assembly.Element("Panels");
                if (panels == null) 
                    return null;

                foreach (XElement panel in panels.Elements())
                {
                    SignPanel sp = new SignPanel();
                    // Case-insensitive match on "true"; any other text gives false.
                    sp.Front = panel.Element("Front").Value.ToLower() == "true";
                    sp.BlockLibrary = panel.Element("BlockLibrary").Value;
                    sp.BlockName = panel.Element("BlockName").Value;
                    sp.PanelDescription = panel.Element("PanelDescription").Value;
                    sp.Location = panel.Element("Location").Value;
                    sp.Application = panel.Element("Application").Value;
                    sp.PanelClass = panel.Element("PanelClass").Value;
                    sp.PanelName = panel.Element("PanelName").Value;
                    sp.PanelSize = panel.Element("PanelSize").Value;
                    sp.State = panel.Element("State").Value;
                    // PayName and PayItem are optional, and a missing one becomes an empty string.
                    if (panel.Element("PayName") != null)
                        sp.PayName = panel.Element("PayName").Value;
                    else
                        sp.PayName = string.Empty;
                    if (panel.Element("PayItem") != null)
                        sp.PayItem = panel.Element("PayItem").Value;
                    else
                        sp.PayItem = string.Empty;
                    // Built only when both parts are non-empty; for example, PayName "A" and
                    // PayItem "12" give "A - 12".
                    if (!string.IsNullOrEmpty(sp.PayName) && !string.IsNullOrEmpty(sp.PayItem))
                        sp.PanelOnlyPayItem = sp.PayName + " - " + sp.PayItem;

                    XElement fields = panel.Element("Fields");
                    foreach (XElement field in fields.Elements())
                    {
                        // Maps on the last character of the element name, so "Field3" fills slot
                        // 3; names ending in any other character are skipped.
                        switch (field.Name.ToString()[field.Name.ToString().Length - 1])
                        {
                            case '0':
                                sp.Fields[0] = field.Value;
                                sp.FieldsUsed[0] = true;
                                break;
                            case '1':
                                sp.Fields[1] = field.Value;
                                sp.FieldsUsed[1] = true;
                                break;
                            case '2':
                                sp.Fields[2] = field.Value;
                                sp.FieldsUsed[2] = true;
                                break;
                            case '3':
                                sp.Fields[3] = field.Value;
                                sp.FieldsUsed[3] = true;
                                break;
                            case '4':
                                sp.Fields[4] = field.Value;
                                sp.FieldsUsed[4] = true;
                                break;
                            case '5':
                                sp.Fields[5] = field.Value;
                                sp.FieldsUsed[5] = true;
                                break;
                        }

                    }

                    builder.Panels.Add(sp);
                }

                // Post is optional, but when it is present all eight children are read and a
                // missing one throws, which makes the method return null; Combined alone defaults
                // to false.
                XElement post = assembly.Element("Post");
                if (post != null)
                {
                    builder.Post.Installation = post.Element("Installation").Value;
                    builder.Post.Mounting = post.Element("Mounting").Value;
                    builder.Post.State = post.Element("State").Value;
                    builder.Post.SignType = post.Element("SignType").Value;
                    builder.Post.Option = post.Element("Option").Value;
                    builder.Post.PayItem = post.Element("PayItem").Value;
                    builder.Post.PayName = post.Element("PayName").Value;
                    builder.Post.BlockName = post.Element("BlockName").Value;
                    if (post.Element("Combined") != null)
                        builder.Combined = post.Element("Combined").Value.ToLower() == "true";
                    else
                        builder.combined = false;
                }
                // A true combined value sets the field directly, so combined stays true and no
                // notification is raised. Otherwise the Structure setter is used, which resets
                // combined to false. PostOnly is never produced here.
                if (builder.combined)
                    builder.structure = PanelAndPostCombined;
                else if (post != null)
                    builder.Structure = PanelAndPost;
                else
                    builder.Structure = PanelOnly;

                // Overwrites the global settings one by one, so a missing element partway through
                // leaves the earlier settings changed while the method returns null; Save is not
                // called here.
                if (loadSettings)
                {
                    XElement label = assembly.Element("Label"); // Load in label settings from XML
                    XElement general = label.Element("General");
                    Properties.Settings.Default.userAddLabelShapes = general.Element("Shapes").Value.ToLower() == "true";
                    Properties.Settings.Default.userGroupPanels = general.Element("Group").Value.ToLower() == "true";
                    Properties.Settings.Default.userLabelDrag = general.Element("Drag").Value;
                    Properties.Settings.Default.userLabelTextStyle = general.Element("Style").Value;
                    XElement panel = label.Element("Panel");
                    Properties.Settings.Default.userLabelPanelName = panel.Element("Name").Value.ToLower() == "true";
                    Properties.Settings.Default.userLabelPanelSize = panel.Element("Size").Value.ToLower() == "true";
                    Properties.Settings.Default.userLabelPanelState = panel.Element("State").Value.ToLower() == "true";
                    Properties.Settings.Default.userLabelPanelLayer = panel.Element("Layer").Value;
                    // Parses with the invariant culture so files written with '.' decimals load
                    // the same under any locale.
                    Properties.Settings.Default.userLabelPanelSpacing = double.Parse(panel.Element("Spacing").Value, System.Globalization.CultureInfo.InvariantCulture);
                    XElement post2 = label.Element("Post");
                    Properties.Settings.Default.userLabelPostPayItem = post2.Element("PayItem").Value.ToLower() == "true";
                    Properties.Settings.Default.userLabelPostStation = post2.Element("Station").Value.ToLower() == "true";
                    Properties.Settings.Default.userLabelPostState = post2.Element("State").Value.ToLower() == "true";
                    Properties.Settings.Default.userLabelPostLayer = post2.Element("Layer").Value;
                    Properties.Settings.Default.userLabelPostSpacing = double.Parse(post2.Element("Spacing").Value, System.Globalization.CultureInfo.InvariantCulture);
                }

                return builder;
            }
            catch (Exception ex)
            { Common.LogUtility.Log("SignAssembly - XMLOpen: " + ex.Message); }
            return null;
        }

        /// <summary>
        /// Validates an XML Document.
        /// </summary>
        /// <param name="xDoc">XDocument</param>
        /// <returns>Returns true if the doc matches the schema, else false.</returns>
        private static bool IsValidXML(XDocument xDoc)
        {
            // Checks only the root, the Panels element and each panel: ten named elements anywhere
            // below the panel and a direct Fields child. Post and Label are not checked, and an
            // empty Panels element passes.
            try
            {
                XElement assemblyNode = xDoc.Root;
                if (assemblyNode == null)
                    return false;
                XElement panels = assemblyNode.Element("Panels");
                if (panels == null)
                    return false;
                foreach (XElement panel in panels.Elements())
                {
                    // Descendants searches the whole subtree, so a matching element nested deeper
                    // also counts.
                    if (!panel.Descendants("Front").Any())
                        return false;
                    if (!panel.Descendants("BlockLibrary").Any())
                        return false;
                    if (!panel.Descendants("BlockName").Any())
                        return false;
                    if (!panel.Descendants("PanelDescription").Any())
                        return false;
                    if (!panel.Descendants("Location").Any())
                        return false;
                    if (!panel.Descendants("Application").Any())
                        return false;
                    if (!panel.Descendants("PanelClass").Any())
                        return false;
                    if (!panel.Descendants("PanelName").Any())
                        return false;
                    if (!panel.Descendants("PanelSize").Any())
                        return false;
                    if (!panel.Descendants("State").Any())
                        return false;
                    XElement fields = panel.Element("Fields");
                    if (fields == null)
                        return false;
                }
                return true;
            }
            catch (Exception ex)
            { Console.WriteLine("SignAssembly - IsValidXML: " + ex.Message); }
            return false;
        }

        /// <summary>
        /// Copies fields directly, so no change notifications fire. Panels are added to the new
        /// instance's own collection, which keeps its Area handler, and the constructor's empty
        /// post is replaced by post.Copy(). On an exception the method returns null.
        /// </summary>
        public SignAssembly Copy()
        {
            try
            {
                SignAssembly copy = new SignAssembly();
                copy.createdTime = createdTime;

                copy.displayName = displayName;
                copy.name = name;
                copy.structure = structure;
                copy.combined = combined;

                foreach (SignPanel panel in panels)
                    copy.panels.Add(panel.Copy());
                copy.post = post.Copy();

                return copy;
            }
            catch (Exception ex)
            { Console.WriteLine("SignAssembly - Copy: " + ex.Message); }
            return null;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Callers in this class pass the property name explicitly, so CallerMemberName only
        /// applies when no name is given.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
