/*
 * Models one sign assembly, a set of panels plus one post, for data binding, and saves it to or
 * loads it from XML in the layout shown below. Area and Width are recomputed from the panels on
 * every read. Setters raise PropertyChanged, and adding or removing panels raises a change for
 * Area. The logger, settings, MicroStation application and defaults object passed to the
 * constructor are reused whenever it builds posts, panels or copies. XMLSave and XMLOpen share
 * that defaults object for label settings, and most methods log failures and return null or
 * nothing instead of throwing.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

using Bentley.Interop.MicroStationDGN;
using Application = Bentley.Interop.MicroStationDGN.Application;

namespace SignsAdminCommon
{
    //Holds all information and methods of a sign object.

    //XML Format
    //<Assembly>
    //  <Panels>
    //      <Panel>
    //          <Front></Front>
    //          <BlockLibrary></BlockLibrary>
    //          <BlockName></BlockName>
    //          <PanelDescription></PanelDescription>
    //          <Location></Location>
    //          <Application></Application>
    //          <PanelClass></PanelClass>
    //          <PanelName></PanelName>
    //          <PanelSize></PanelSize>
    //          <State></State>
    //          <Fields>
    //              <Field0></Field0>
    //              <Field1></Field1>
    //              <Field2></Field2>
    //              <Field3></Field3>
    //              <Field4></Field4>
    //              <Field5></Field5>
    //          </Fields>
    //      </Panel>
    //  </Panels>
    //  <Post>
    //      <Installation></Installation>
    //      <Mounting></Mounting>
    //      <State></State>
    //      <SignType></SignType>
    //      <Option></Option>
    //      <PayItem></PayItem>
    //      <PayName></PayName>
    //      <BlockName></BlockName>
    //      <Combined></Combined>
    //  </Post>
    //  <Label>
    //      <General></General>
    //      <Panel></Panel>
    //      <Post></Post>
    //  </Label>
    //</Assembly>

    public class SignAssembly : INotifyPropertyChanged
    {
        /// <summary>
        /// Backing fields. Copy and XMLOpen sometimes assign these directly, which bypasses the
        /// change notifications raised by the property setters.
        /// </summary>
        private bool combined;
        private string displayName;
        /// <summary>
        /// Created up front so the constructor can hook CollectionChanged on it. A collection
        /// assigned later through the Panels setter is not hooked.
        /// </summary>
        private ObservableCollection<SignPanel> panels = new ObservableCollection<SignPanel>();
        private string name;
        private SignPost post;
        private string structure;
        private DateTime createdTime;

        /// <summary>
        /// The CreatedTime, Panels and Combined setters raise no change notification, unlike Post,
        /// Structure, DisplayName and Name.
        /// </summary>
        public DateTime CreatedTime { get => createdTime; set => createdTime = value; }
        public ObservableCollection<SignPanel> Panels { get => panels; set => panels = value; }
        public SignPost Post { get => post; set { post = value; NotifyPropertyChanged(); } }
        public string Structure { get => structure; set { structure = value; NotifyPropertyChanged(); } }
        public bool Combined { get => combined; set => combined = value; }
        public string DisplayName { get => displayName; set { displayName = value; NotifyPropertyChanged(); } }
        public string Name { get => name; set { name = value; NotifyPropertyChanged(); } }

        /// <summary>
        /// The sum of every panel's Area, recomputed on each read. An assembly with no panels gives
        /// 0.
        /// </summary>
        public double Area
        {
            get
            {
                double area = 0;
                foreach (SignPanel panel in Panels)
                {
                    area += panel.Area;
                }
                return area;
            }
        }

        /// <summary>
        /// Width of the widest row. For each row 0 to 4, the widths of back panels and of front
        /// panels are summed separately, and the largest single sum wins. Example: front panels of
        /// widths 3 and 4 in row 0 give 7, and one back panel of width 5 in row 1 gives 5, so Width
        /// is 7. Panels in rows outside 0–4 are not counted, and any exception is logged and yields
        /// 0.
        /// </summary>
        public double Width
        {
            get
            {
                double widthM = 0;
                try
                {
                    for (int i = 0; i < 5; i++)
                    {
                        var panelsB = from a in Panels
                                      where a.Row == i && a.Front == false
                                      select a;
                        double width = 0;
                        foreach (SignPanel panel in panelsB)
                        {
                            width += panel.Width;
                        }
                        if (widthM < width)
                        {
                            widthM = width;
                        }

                        width = 0;
                        var panelsF =
                            (from panel in Panels
                             where panel.Row == i && panel.Front == true
                             orderby panel.Column
                             select panel);

                        foreach (SignPanel panel in panelsF)
                        {
                            width += panel.Width;
                        }
                        if (widthM < width)
                        {
                            widthM = width;
                        }
                    }

                    return widthM;
                }
                catch (Exception ex)
                {
                    Loggers.Log("SignAssembly - Width: " + ex.Message);
                }

                return 0;
            }
        }

        /// <summary>
        /// These dependencies are kept from the constructor so that Copy and XMLOpen can build new
        /// assemblies and panels with the same context.
        /// </summary>
        private Application oMSApp { get; set; }
        private SignDefaultProperties sdp { get; set; }

        private AppLogger applgr { get; set; }
        private ApplicationSettings m_appSettings { get; set; }

        /// <summary>
        /// Besides storing its dependencies, the constructor replaces the static Loggers.applgr
        /// with the given logger. Every new assembly, including copies and opened files, therefore
        /// redirects the shared log.
        /// </summary>
        public SignAssembly(AppLogger _applgr, ApplicationSettings _as, Application _ms, SignDefaultProperties _sdp)
        {
            this.oMSApp = _ms;
            this.m_appSettings = _as;
            this.applgr = _applgr;
            Loggers.applgr = _applgr;
            this.sdp = _sdp;
            // Each assembly starts with its own empty post, built from the logger and settings
            // only.
            this.post = new SignPost(applgr, m_appSettings);
            try
            {
                // Panel additions, removals and replacements raise PropertyChanged for Area,
                // because Area has no setter of its own to notify.
                this.Panels.CollectionChanged += (s, e) =>
                {
                    NotifyPropertyChanged("Area");
                };
            }
            catch (Exception ex)
            {
                Loggers.Log("SignAssembly - SignAssembly: " + ex.Message);
            }
        }

        /// <summary>
        /// Builds a new assembly with the same dependencies and copies the fields directly, so no
        /// change events fire for them. The panels and the post are filled from the results of
        /// their own Copy methods, which replaces the empty post the constructor made. If any step
        /// throws, the error is logged and null is returned.
        /// </summary>
        public SignAssembly Copy()
        {
            try
            {
                SignAssembly sign = new SignAssembly(applgr, m_appSettings, oMSApp, sdp);
                sign.createdTime = this.createdTime;
                sign.displayName = this.displayName;
                sign.name = this.name;
                sign.structure = this.structure;
                sign.combined = this.combined;
                foreach (SignPanel p in panels)
                {
                    SignPanel t = p.Copy();
                    // Each Add raises the copy's Area notification once.
                    sign.panels.Add(t);
                }
                sign.post = post.Copy();

                return sign;
            }
            catch (Exception ex)
            {
                Loggers.Log("SignAssembly - Copy: " + ex.Message);
            }

            return null;
        }

        /// <summary>
        /// Serializes the assembly passed in, which need not be this instance, but reads the label
        /// settings and starting folder from this instance's defaults object. The whole document is
        /// built in memory first and is written only if the user confirms the save dialog;
        /// cancelling leaves no file.
        /// </summary>
        public void XMLSave(SignAssembly assembly)
        {
            try
            {
                XDocument xDoc = new XDocument();
                XElement xRoot = new XElement("Assembly");
                xDoc.Add(xRoot);

                XElement xPanelsRoot = new XElement("Panels");
                xRoot.Add(xPanelsRoot);

                foreach (SignPanel panel in assembly.Panels)
                {
                    XElement xPanel = new XElement("Panel");
                    xPanelsRoot.Add(xPanel);
                    // XElement writes booleans as lowercase true or false, which is the form
                    // XMLOpen compares against.
                    xPanel.Add(new XElement("Front", panel.Front));
                    xPanel.Add(new XElement("BlockLibrary", panel.BlockLibrary));
                    xPanel.Add(new XElement("BlockName", panel.BlockName));
                    xPanel.Add(new XElement("PanelDescription", panel.PanelDescription));
                    xPanel.Add(new XElement("Location", panel.Location));
                    xPanel.Add(new XElement("Application", panel.Application));
                    xPanel.Add(new XElement("PanelClass", panel.PanelClass));
                    xPanel.Add(new XElement("PanelName", panel.PanelName));
                    xPanel.Add(new XElement("PanelSize", panel.PanelSize));
                    xPanel.Add(new XElement("State", panel.State));

                    XElement fieldRoot = new XElement("Fields");
                    xPanel.Add(fieldRoot);

                    // Only the slots flagged in FieldsUsed are written, as Field0 to Field5, so
                    // unused slots are absent rather than empty. Both FieldsUsed and Fields are
                    // indexed up to 5.
                    for (int j = 0; j < 6; j++)
                    {
                        if (panel.FieldsUsed[j])
                        {
                            fieldRoot.Add(new XElement("Field" + j.ToString(), panel.Fields[j]));
                        }
                    }
                }

                // The Post element is written only when PayName has non-blank text. Without it,
                // XMLOpen reports the structure as Panel Only, and because Combined sits inside
                // Post, it is saved only together with the post.
                if (!String.IsNullOrWhiteSpace(assembly.Post.PayName))
                {
                    XElement xPost = new XElement("Post");
                    xRoot.Add(xPost);

                    xPost.Add(new XElement("Installation", assembly.Post.Installation));
                    xPost.Add(new XElement("Mounting", assembly.Post.Mounting));
                    xPost.Add(new XElement("State", assembly.Post.State));
                    xPost.Add(new XElement("SignType", assembly.Post.SignType));
                    xPost.Add(new XElement("Option", assembly.Post.Option));
                    xPost.Add(new XElement("PayItem", assembly.Post.PayItem));
                    xPost.Add(new XElement("PayName", assembly.Post.PayName));
                    xPost.Add(new XElement("BlockName", assembly.Post.BlockName));
                    xPost.Add(new XElement("Combined", assembly.Combined));
                }

                // The Label section always records the current label defaults, so XMLOpen can
                // restore them when asked.
                XElement xLabelRoot = new XElement("Label");
                xRoot.Add(xLabelRoot);

                XElement xGeneral = new XElement("General");
                xLabelRoot.Add(xGeneral);
                xGeneral.Add(new XElement("Shapes", sdp.userAddLabelShapes));
                xGeneral.Add(new XElement("Group", sdp.userGroupPanels));
                xGeneral.Add(new XElement("Drag", sdp.userLabelDrag));
                xGeneral.Add(new XElement("Style", sdp.userLabelTextStyle));

                XElement xPanelTxt = new XElement("Panel");
                xLabelRoot.Add(xPanelTxt);
                xPanelTxt.Add(new XElement("Name", sdp.userLabelPanelName));
                xPanelTxt.Add(new XElement("Size", sdp.userLabelPanelSize));
                xPanelTxt.Add(new XElement("State", sdp.userLabelPanelState));
                xPanelTxt.Add(new XElement("Layer", sdp.userLabelPanelLayer));
                // XElement writes doubles in culture-invariant form, which matches the invariant
                // parse in XMLOpen.
                xPanelTxt.Add(new XElement("Spacing", sdp.userLabelPanelSpacing));

                XElement xPostTxt = new XElement("Post");
                xLabelRoot.Add(xPostTxt);
                xPostTxt.Add(new XElement("PayItem", sdp.userLabelPostPayItem));
                xPostTxt.Add(new XElement("Station", sdp.userLabelPostStation));
                xPostTxt.Add(new XElement("State", sdp.userLabelPostState));
                xPostTxt.Add(new XElement("Layer", sdp.userLabelPostLayer));
                xPostTxt.Add(new XElement("Spacing", sdp.userLabelPostSpacing));

                SaveFileDialog sfd = new SaveFileDialog();
                sfd.Title = "Save Assembly";
                sfd.DefaultExt = ".xml";
                sfd.Filter = "XML |*.xml";
                sfd.AddExtension = true;
                sfd.InitialDirectory = sdp.userBrowse;
                // ShowDialog blocks until the user closes the dialog, and any result other than OK
                // returns without saving.
                var result = sfd.ShowDialog();
                if (result != System.Windows.Forms.DialogResult.OK)
                {
                    return;
                }
                xDoc.Save(sfd.FileName);
            }
            catch (Exception ex)
            {
                Loggers.Log("SignAssembly - XMLSave: " + ex.Message);
            }
        }

        /// <summary>
        /// Builds a new assembly from a saved file and returns it. It returns null when the file
        /// cannot be loaded, fails IsValidXML, or any later read throws. With loadSettings true, it
        /// also overwrites the label settings in the shared defaults object, and everything else
        /// holding that object sees the change at once.
        /// </summary>
        public SignAssembly XMLOpen(string fileName, bool loadSettings)
        {
            try
            {
                SignAssembly n = new SignAssembly(applgr, m_appSettings, oMSApp, sdp);
                // The name is the text after the last backslash, so C:\Signs\A12.xml gives
                // A12.xml, and the next line drops four characters to leave A12.
                string newName = fileName.Substring(fileName.LastIndexOf('\\') + 1);
                // Exactly four characters are dropped, whatever the extension. A file name shorter
                // than four characters throws, and the outer catch returns null.
                newName = newName.Substring(0, newName.Length - 4);
                n.Name = newName;
                n.displayName = newName;
                XDocument xDoc = null;
                // A file that cannot be read or parsed returns null here without being logged.
                try
                {
                    xDoc = XDocument.Load(fileName);
                }
                catch
                {
                    return null;
                }

                // IsValidXML accepts panel children found at any depth, while the reads below look
                // only at direct children. A child found only deeper passes validation, then
                // throws on access and is logged by the outer catch.
                if (!IsValidXML(xDoc))
                {
                    return null;
                }

                XElement xRoot = xDoc.Root;

                if (xRoot == null)
                {
                    return null;
                }

                XElement xPanels = xRoot.Element("Panels");
                if (xPanels == null)
                {
                    return null;
                }

                // Every child of Panels is treated as a panel, whatever its element name.
                foreach (XElement xPanel in xPanels.Elements())
                {
                    SignPanel panel = new SignPanel(applgr, m_appSettings, oMSApp, sdp);
                

                    // Only the text "true", in any letter case, counts as true; anything else,
                    // including "1", reads as false.
                    panel.Front = (xPanel.Element("Front").Value.ToLower() == "true") ? true : false;
                    panel.BlockLibrary = xPanel.Element("BlockLibrary").Value;
                    panel.BlockName = xPanel.Element("BlockName").Value;
                    panel.PanelDescription = xPanel.Element("PanelDescription").Value;
                    panel.Location = xPanel.Element("Location").Value;
                    panel.Application = xPanel.Element("Application").Value;
                    panel.PanelClass = xPanel.Element("PanelClass").Value;
                    panel.PanelName = xPanel.Element("PanelName").Value;
                    panel.PanelSize = xPanel.Element("PanelSize").Value;
                    panel.State = xPanel.Element("State").Value;

                    XElement fields = xPanel.Element("Fields");

                    // IsValidXML guarantees that Fields is present, but its children may be any
                    // subset of the slots.
                    foreach (XElement field in fields.Elements())
                    {
                        // The slot is chosen by the last character of the element name, so Field3
                        // fills slot 3 and marks it used. Names ending in anything other than 0–5
                        // are ignored, and if a slot repeats, the last value wins.
                        switch (field.Name.ToString()[field.Name.ToString().Length - 1])
                        {
                            case '0':
                                panel.Fields[0] = field.Value;
                                panel.FieldsUsed[0] = true;
                                break;
                            case '1':
                                panel.Fields[1] = field.Value;
                                panel.FieldsUsed[1] = true;
                                break;
                            case '2':
                                panel.Fields[2] = field.Value;
                                panel.FieldsUsed[2] = true;
                                break;
                            case '3':
                                panel.Fields[3] = field.Value;
                                panel.FieldsUsed[3] = true;
                                break;
                            case '4':
                                panel.Fields[4] = field.Value;
                                panel.FieldsUsed[4] = true;
                                break;
                            case '5':
                                panel.Fields[5] = field.Value;
                                panel.FieldsUsed[5] = true;
                                break;
                        }
                    }

                    n.Panels.Add(panel);
                }

                XElement xPost = xRoot.Element("Post");
                // If Post is missing, the constructor's empty post stays in place. When Post is
                // present, all eight text children must exist, while Combined is optional and
                // reads as false when absent.
                if (xPost != null)
                {
                    n.Post.Installation = xPost.Element("Installation").Value;
                    n.Post.Mounting = xPost.Element("Mounting").Value;
                    n.Post.State = xPost.Element("State").Value;
                    n.Post.SignType = xPost.Element("SignType").Value;
                    n.Post.Option = xPost.Element("Option").Value;
                    n.Post.PayItem = xPost.Element("PayItem").Value;
                    n.Post.PayName = xPost.Element("PayName").Value;
                    n.Post.BlockName = xPost.Element("BlockName").Value;
                    if(xPost.Element("Combined") != null)
                    {
                        n.Combined = (xPost.Element("Combined").Value.ToLower() == "true") ? true : false;
                    }
                    else
                    {
                        n.combined = false;
                    }
                }

                // Structure is derived rather than read from the file. Combined gives "Panel and
                // Post Combined"; otherwise a Post element gives "Panel and Post" and no Post
                // gives "Panel Only". combined can only be true when Post existed.
                if (n.combined)
                {
                    n.structure = "Panel and Post Combined";
                }
                else
                {
                    if (xPost != null)
                    {
                        n.Structure = "Panel and Post";
                    }
                    else
                    {
                        n.Structure = "Panel Only";
                    }
                }
                // When settings are requested, the Label section and all of its children must be
                // present. If any is missing, the exception discards the whole assembly and null
                // is returned, even though the panels were already read.
                if (loadSettings == true)
                {
                    XElement xLabelRoot = xRoot.Element("Label");

                    XElement xGeneral = xLabelRoot.Element("General");
                    sdp.userAddLabelShapes = (xGeneral.Element("Shapes").Value.ToLower() == "true") ? true : false;
                    sdp.userGroupPanels = (xGeneral.Element("Group").Value.ToLower() == "true") ? true : false;
                    sdp.userLabelDrag = xGeneral.Element("Drag").Value;
                    sdp.userLabelTextStyle = xGeneral.Element("Style").Value;

                    XElement xPanelTxt = xLabelRoot.Element("Panel");
                    sdp.userLabelPanelName = (xPanelTxt.Element("Name").Value.ToLower() == "true") ? true : false;
                    sdp.userLabelPanelSize = (xPanelTxt.Element("Size").Value.ToLower() == "true") ? true : false;
                    sdp.userLabelPanelState = (xPanelTxt.Element("State").Value.ToLower() == "true") ? true : false;
                    sdp.userLabelPanelLayer = xPanelTxt.Element("Layer").Value;
                    // Parsed with the invariant culture to match how XElement wrote it, so 1.5
                    // reads back as 1.5 in any locale.
                    sdp.userLabelPanelSpacing = Convert.ToDouble(xPanelTxt.Element("Spacing").Value, System.Globalization.CultureInfo.InvariantCulture);

                    XElement xPostTxt = xLabelRoot.Element("Post");
                    sdp.userLabelPostPayItem = (xPostTxt.Element("PayItem").Value.ToLower() == "true") ? true : false;
                    sdp.userLabelPostStation = (xPostTxt.Element("Station").Value.ToLower() == "true") ? true : false;
                    sdp.userLabelPostState = (xPostTxt.Element("State").Value.ToLower() == "true") ? true : false;
                    sdp.userLabelPostLayer = xPostTxt.Element("Layer").Value;
                    sdp.userLabelPostSpacing = Convert.ToDouble(xPostTxt.Element("Spacing").Value, System.Globalization.CultureInfo.InvariantCulture);
                }

                return n;
            }
            catch (Exception ex)
            {
                Loggers.Log("SignAssembly - XMLOpen: " + ex.Message);
            }

            return null;
        }

        /// <summary>
        /// A structural check run before reading. It needs a root and a Panels child, and under
        /// each panel one element of each required name at any depth plus a direct Fields child. An
        /// empty Panels passes, and Post and Label are not checked.
        /// </summary>
        private static bool IsValidXML(XDocument xDoc)
        {
            try
            {
                XElement xRoot = xDoc.Root;
                if (xRoot == null)
                {
                    return false;
                }

                XElement xPanels = xRoot.Element("Panels");
                if (xPanels == null)
                {
                    return false;
                }

                foreach (XElement xItem in xPanels.Elements())
                {
                    if (!xItem.Descendants("Front").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("BlockLibrary").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("BlockName").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("PanelDescription").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("Location").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("Application").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("PanelClass").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("PanelName").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("PanelSize").Any())
                    {
                        return false;
                    }

                    if (!xItem.Descendants("State").Any())
                    {
                        return false;
                    }

                    if (xItem.Element("Fields") == null)
                    { 
                        return false;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Loggers.Log("SignAssembly - IsValidXML: " + ex.Message);
            }
            return false;
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// CallerMemberName fills in the calling property, so setting Name raises PropertyChanged
        /// for "Name". Area is raised by passing its name explicitly.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
