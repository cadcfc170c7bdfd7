/*
 * Loads named label presets from SettingsLabel.xml in the document folder into an observable
 * collection when constructed, and writes the whole collection back each time a preset is saved.
 * Each preset is one child of the root with Name, General, Panel and Post sections.
 * SignLabelSetting holds the parsed values, one property per element. The loader and SaveSetting
 * use the same element names and text formats, so a saved file reads back into equal presets,
 * except that a null string property comes back as an empty string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Xml.Linq;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace BelneVel
{
    /// <summary>
    /// One label preset. Each property maps to one element: the four after Name sit under General,
    /// and the Panel and Post properties sit under Panel and Post. The element name is the property
    /// name without its Panel or Post prefix, so PostCountLayer is read from Post/CountLayer.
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
        public double PanelSpacing { get; set; }

        public bool PostPayItem { get; set; }
        public bool PostStation { get; set; }
        public bool PostState { get; set; }
        public string PostLayer { get; set; }
        public string PostCountLayer { get; set; }
        public double PostSpacing { get; set; }
    }

    public class LabelSettings
    {
        #region Member Variables
        /// <summary>
        /// Created at the start of the constructor before any file access, so it is an empty
        /// collection, not null, when the file is missing or unreadable.
        /// </summary>
        private ObservableCollection<SignLabelSetting> signLabelSettings;
        #endregion

        #region Properties
        public ObservableCollection<SignLabelSetting> SignLabelSettings
        {
            get { return this.signLabelSettings; } 
            set
            {
                // Replaces the whole collection. SaveSetting works on whatever collection this
                // holds, so assigning here changes what the next save writes to disk.
                signLabelSettings = value;
                NotifyPropertyChanged("SignLabelSettings");                
            }
        }
        #endregion

        /// <summary>
        /// A file that cannot be read is logged and leaves the collection empty. A preset with a
        /// missing element or a bad spacing value is logged and skipped; the others still load.
        /// </summary>
        public LabelSettings()
        {
            try
            {
                signLabelSettings = new ObservableCollection<SignLabelSetting>();

                XDocument doc = null;
                try
                { doc = XDocument.Load(PeltelinSigns.appSettings.DocFolder + "\\SettingsLabel.xml"); }
                catch (Exception ex)
                { Common.LogUtility.Log("LabelSettings.cs - LabelSettings: " + ex.Message); return;  }

                XElement root = doc.Root;
                if (root == null)
                    return;

                // Every child element of the root is read as a preset, whatever its own element
                // name is.
                foreach (XElement el in root.Elements()) // labelsetting
                {
                    try
                    {
                    SignLabelSetting setting = new SignLabelSetting();

                    setting.Name = el.Element("Name").Value;

                    XElement general = el.Element("General");
                    // The text is lowercased before the comparison, so "True" and "TRUE" read as
                    // true, while anything else, including "1" or "yes", reads as false.
                    setting.Shapes = (general.Element("Shapes").Value.ToLower() == "true") ? true : false;
                    setting.Group = (general.Element("Group").Value.ToLower() == "true") ? true : false;
                    setting.Drag = general.Element("Drag").Value;
                    setting.Style = general.Element("Style").Value;

                    XElement panel = el.Element("Panel");
                    setting.PanelName = (panel.Element("Name").Value.ToLower() == "true") ? true : false;
                    setting.PanelSize = (panel.Element("Size").Value.ToLower() == "true") ? true : false;
                    setting.PanelState = (panel.Element("State").Value.ToLower() == "true") ? true : false;
                    setting.PanelLayer = panel.Element("Layer").Value;
                    // The invariant format SaveSetting writes. Empty or non-numeric text throws here,
                    // which skips the preset as described for the constructor.
                    setting.PanelSpacing = Double.Parse(panel.Element("Spacing").Value, CultureInfo.InvariantCulture);

                    XElement post = el.Element("Post");
                    setting.PostPayItem = (post.Element("PayItem").Value.ToLower() == "true") ? true : false;
                    setting.PostStation = (post.Element("Station").Value.ToLower() == "true") ? true : false;
                    setting.PostState = (post.Element("State").Value.ToLower() == "true") ? true : false;
                    setting.PostLayer = post.Element("Layer").Value;
                    setting.PostCountLayer = post.Element("CountLayer").Value;
                    // As with PanelSpacing, "2.5" parses to 2.5, but "2,5" throws and drops the
                    // preset.
                    setting.PostSpacing = Double.Parse(post.Element("Spacing").Value, CultureInfo.InvariantCulture);
                
                    // Presets are added in file order and names are not checked, so two presets
                    // with the same name both load.
                    signLabelSettings.Add(setting);
                    }
                    catch (Exception ex)
                    {
                        Common.LogUtility.Log("LabelSettings - LabelSettings: " + ex.Message);
                    }
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("LabelSettings - LabelSettings: " + ex.Message); 
            }
           
           
        }

        /// <summary>
        /// Replaces the first preset whose Name matches exactly (case-sensitive), or appends the
        /// preset if no name matches, then rewrites the whole file from the collection. The
        /// replaced preset moves to the end: with presets A, B, C, saving a new B gives A, C, B in
        /// memory and in the file. If writing fails, the error is logged but the in-memory change
        /// stays.
        /// </summary>
        public void SaveSetting(SignLabelSetting setting)
        {
            try
            {
                if (signLabelSettings.Any(a => a.Name == setting.Name))
                    signLabelSettings.Remove(signLabelSettings.First(a => a.Name == setting.Name));

                signLabelSettings.Add(setting);

                // The document is rebuilt from scratch each time, so any elements in the old file
                // that this code does not write are lost.
                XDocument doc = new XDocument();
                XElement root = new XElement("LabelSettings");
                doc.Add(root);

                foreach(SignLabelSetting lblset in signLabelSettings)
                {
                    XElement labelsetting = new XElement("LabelSetting");                    
                    root.Add(labelsetting);

                    labelsetting.Add(new XElement("Name", lblset.Name));

                    XElement general = new XElement("General");
                    labelsetting.Add(general);
                    // XElement writes bools as "true" or "false", which the constructor's
                    // lowercase comparison reads back correctly.
                    general.Add(new XElement("Shapes",lblset.Shapes));
                    general.Add(new XElement("Group",lblset.Group));
                    general.Add(new XElement("Drag",lblset.Drag));
                    general.Add(new XElement("Style",lblset.Style));

                    XElement panel = new XElement("Panel");
                    labelsetting.Add(panel);
                    panel.Add(new XElement("Name",lblset.PanelName));
                    panel.Add(new XElement("Size",lblset.PanelSize));
                    panel.Add(new XElement("State",lblset.PanelState));
                    panel.Add(new XElement("Layer",lblset.PanelLayer));
                    // XElement writes doubles in invariant form, matching the invariant
                    // Double.Parse in the constructor, so 0.5 saves as "0.5" under any culture.
                    panel.Add(new XElement("Spacing",lblset.PanelSpacing));

                    XElement post = new XElement("Post");
                    labelsetting.Add(post);
                    post.Add(new XElement("PayItem", lblset.PostPayItem));
                    post.Add(new XElement("Station", lblset.PostStation));
                    post.Add(new XElement("State", lblset.PostState));
                    post.Add(new XElement("Layer", lblset.PostLayer));
                    post.Add(new XElement("CountLayer", lblset.PostCountLayer));
                    post.Add(new XElement("Spacing", lblset.PostSpacing));
                }

                // Overwrites the same path the constructor reads from.
                doc.Save(PeltelinSigns.appSettings.DocFolder + "\\SettingsLabel.xml");
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("LabelSettings - SaveSetting: " + ex.Message); 
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// CallerMemberName fills in the calling member's name when no argument is given; the
        /// setter above passes the name explicitly.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
