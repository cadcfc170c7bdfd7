/*
 * Reads and writes label presets stored in SettingsLabel.xml in the application executable folder.
 * The LabelSettings constructor turns each child of the root into a SignLabelSetting, read from
 * its General, Panel and Post sections. An unreadable file is logged and leaves the collection
 * empty, and a preset that fails to read is logged and skipped. SaveSetting replaces any preset
 * with the same name, appends the given one, and rewrites the whole file from the in-memory
 * collection. Errors are logged and never rethrown in either direction.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using SignsCommon;

namespace BraviLia
{
    /// <summary>
    /// Holds the data for one preset and maps element for element to SettingsLabel.xml. Name is the
    /// key that SaveSetting matches on.
    /// </summary>
    public class SignLabelSetting
    {
        public string Name { get; set; }
        public bool Shapes { get; set; }
        public bool Group { get; set; }
        public string Drag { get; set; }
        public string Style { get; set; }
        public bool PanelName { get; set; }
        public bool PanelSize { get; set; }
        public bool PanelState { get; set; }
        public string PanelLayer { get; set; }
        /// <summary>
        /// XElement writes the double in XML form, so 2.5 is written as "2.5", which the
        /// constructor reads back with the invariant culture.
        /// </summary>
        public double PanelSpacing { get; set; }
        public bool PostPayItem { get; set; }
        public bool PostStation { get; set; }
        public bool PostState { get; set; }
        public string PostLayer { get; set; }
        public double PostSpacing { get; set; }
    }

    /// <summary>
    /// Reader for label settings UI
    /// </summary>
    public class LabelSettings
    {
        /// <summary>
        /// The constructor fills this field directly, so no change notification fires while
        /// loading.
        /// </summary>
        private ObservableCollection<SignLabelSetting> signLabelSettings;

        public ObservableCollection<SignLabelSetting> SignLabelSettings { 
            get { return signLabelSettings; }
            // Replacing the whole collection raises PropertyChanged for SignLabelSettings. Adding
            // or removing items is reported by the ObservableCollection itself.
            set 
            { 
                signLabelSettings = value;
                NotifyPropertyChanged("SignLabelSettings");
            }
        }

        /// <summary>
        /// Constructor for the setting reader, reads from the label setting XML file and set up the setting UI
        /// </summary>
        public LabelSettings()
        {
            try
            {
                // The collection is created before anything can fail, so it is never null after
                // construction. SaveSetting depends on this.
                signLabelSettings = new ObservableCollection<SignLabelSetting>();

                XDocument document = null;
                try
                {
                    // This is the same path SaveSetting writes to: the AppExecutable folder for
                    // this assembly's location plus "\SettingsLabel.xml".
                    document = XDocument.Load(new ApplicationFolders {AssemblyLocation = GetType().Assembly.Location}.AppExecutable + @"\SettingsLabel.xml");
                }
                catch (System.Exception e)
                {
                    Common.LogUtility.LogError(@"LabelSettings.cs - LabelSettings: " + e.Message);
                    
                    // The collection is left empty. The first SaveSetting then creates the file
                    // holding only that preset.
                    return;
                }
                
                XElement root = document.Root;
                if (root == null)
                {
                    return;
                }
                // Every child of the root is read as a preset whatever its tag is. SaveSetting
                // writes them as LabelSetting.
                foreach (XElement settingXML in root.Elements())
                {
                    try
                    {
                    SignLabelSetting setting = new SignLabelSetting();
                    // Every element read below is required. A missing one throws, and that
                    // preset is skipped while reading goes on with the next one.
                    setting.Name = settingXML.Element("Name").Value;

                    XElement general = settingXML.Element("General");
                    // The text is lowercased before the comparison, so "True" and "TRUE" give
                    // true. Any other text, such as "1" or "yes", gives false without an error.
                    // SaveSetting writes booleans as "true" or "false".
                    setting.Shapes = general.Element("Shapes").Value.ToLower() == "true" ? true : false;
                    setting.Group = general.Element("Group").Value.ToLower() == "true" ? true : false;
                    // Drag and Style are kept as raw text with no checking.
                    setting.Drag = general.Element("Drag").Value;
                    setting.Style = general.Element("Style").Value;

                    XElement panel = settingXML.Element("Panel");
                    setting.PanelName = panel.Element("Name").Value.ToLower() == "true" ? true : false;
                    setting.PanelSize = panel.Element("Size").Value.ToLower() == "true" ? true : false;
                    setting.PanelState = panel.Element("State").Value.ToLower() == "true" ? true : false;
                    setting.PanelLayer = panel.Element("Layer").Value;
                    // double.Parse reads the invariant format that SaveSetting writes. A value that
                    // does not parse is handled the same way a missing element is.
                    setting.PanelSpacing = double.Parse(panel.Element("Spacing").Value, CultureInfo.InvariantCulture);

                    XElement post = settingXML.Element("Post");
                    setting.PostPayItem = post.Element("PayItem").Value.ToLower() == "true" ? true : false;
                    setting.PostStation = post.Element("Station").Value.ToLower() == "true" ? true : false;
                    setting.PostState = post.Element("State").Value.ToLower() == "true" ? true : false;
                    setting.PostLayer = post.Element("Layer").Value;
                    setting.PostSpacing = double.Parse(post.Element("Spacing").Value, CultureInfo.InvariantCulture);

                    // Add comes after all the reads, so a preset that fails partway adds nothing.
                    // Names are not checked here, so two presets with one name both load, and
                    // SaveSetting later removes only the first match.
                    signLabelSettings.Add(setting);
                    }
                    catch (Exception ex)
                    {
                        Common.LogUtility.LogError(@"LabelSettings - LabelSettings: " + ex.Message);
                    }
                }
            }
            catch (Exception e)
            {
                // This catch handles failures outside the per-preset loop, such as building the
                // file path.
                Common.LogUtility.LogError(@"LabelSettings - LabelSettings: " + e.Message);
            }
        }

        /// <summary>
        /// Save the reader generated UI settings to the setting XML file
        /// </summary>
        /// <param name="setting">Reader generated UI settings</param>
        public void SaveSetting(SignLabelSetting setting)
        {
            try
            {
                // Matching is exact and case-sensitive. For example, saving "Default" into
                // [Default, Other] gives [Other, Default], so a resaved preset moves to the end of
                // both the list and the file.
                if (signLabelSettings.Any(a => a.Name == setting.Name))
                {
                    signLabelSettings.Remove(signLabelSettings.First(a => a.Name == setting.Name));
                }
                signLabelSettings.Add(setting);
                // The document is rebuilt from scratch with the element names the constructor
                // reads, so a saved file loads back into the same presets.
                XDocument document = new XDocument();
                XElement root = new XElement("LabelSettings");
                document.Add(root);
                foreach (var instance in signLabelSettings)
                {
                    XElement SettingRoot = new XElement("LabelSetting");
                    root.Add(SettingRoot);
                    SettingRoot.Add(new XElement("Name", instance.Name));
                    XElement general = new XElement("General");
                    SettingRoot.Add(general);
                    general.Add(new XElement("Shapes", instance.Shapes));
                    general.Add(new XElement("Group", instance.Group));
                    general.Add(new XElement("Drag", instance.Drag));
                    general.Add(new XElement("Style", instance.Style));
                    XElement panel = new XElement("Panel");
                    SettingRoot.Add(panel);
                    panel.Add(new XElement("Name", instance.PanelName));
                    panel.Add(new XElement("Size", instance.PanelSize));
                    panel.Add(new XElement("State", instance.PanelState));
                    panel.Add(new XElement("Layer", instance.PanelLayer));
                    panel.Add(new XElement("Spacing", instance.PanelSpacing));
                    XElement post = new XElement("Post");
                    SettingRoot.Add(post);
                    post.Add(new XElement("PayItem", instance.PostPayItem));
                    post.Add(new XElement("Station", instance.PostStation));
                    post.Add(new XElement("State", instance.PostState));
                    post.Add(new XElement("Layer", instance.PostLayer));
                    post.Add(new XElement("Spacing", instance.PostSpacing));
                }
                // The path is resolved the same way the constructor resolves it.
                ApplicationFolders folders = new ApplicationFolders();
                folders.AssemblyLocation = GetType().Assembly.Location;
                document.Save(folders.AppExecutable + @"\SettingsLabel.xml");
            }
            catch (System.Exception e)
            {
                // If writing fails, the in-memory collection keeps the replacement even though the
                // file was not updated.
                Common.LogUtility.LogError(@"LabelSettings - SaveSetting: " + e.Message);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The setter passes the property name explicitly, so the caller-name default is not used
        /// there.
        /// </summary>
        private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberName]
        string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
