// Stand-in for the host's XML settings file (Bentley.ECObjects.UI.XmlSettings): entries by section and name, read from the file
// when it exists and written back by SaveSettings (<Settings><Section Name=".."><Entry Name=".." Value=".."/></Section>).
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Bentley.ECObjects.UI
{
    public class XmlSettings
    {
        private readonly string fileName;
        private readonly XElement root;

        public XmlSettings(string fileName)
        {
            this.fileName = fileName;
            root = File.Exists(fileName) ? XDocument.Load(fileName).Root : new XElement("Settings");
        }

        /// <summary>The entry's value; null when the section or entry is absent.</summary>
        public string GetSectionEntryValue(string section, string entry)
        {
            XElement element = Entry(section, entry, false);
            return element == null ? null : (string)element.Attribute("Value");
        }

        public void SetSectionEntryValue(string section, string entry, string value)
        {
            Entry(section, entry, true).SetAttributeValue("Value", value);
        }

        public void SaveSettings()
        {
            new XDocument(root).Save(fileName);
        }

        private XElement Entry(string section, string entry, bool create)
        {
            XElement sectionElement = root.Elements("Section").FirstOrDefault(e => (string)e.Attribute("Name") == section);
            if (sectionElement == null)
            {
                if (!create)
                    return null;
                root.Add(sectionElement = new XElement("Section", new XAttribute("Name", section)));
            }
            XElement entryElement = sectionElement.Elements("Entry").FirstOrDefault(e => (string)e.Attribute("Name") == entry);
            if (entryElement == null && create)
                sectionElement.Add(entryElement = new XElement("Entry", new XAttribute("Name", entry)));
            return entryElement;
        }
    }
}
