/*
 * Models a list of components, each carrying ref_id, name and prefix attributes, for reading and
 * writing with XmlSerializer. With no XmlRoot attribute, the root element takes the class name.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common
{
    public class ComponentsXMLData
    {
        public class ComponentData
        {
            private string ref_id;
            private string name;
            private string prefix;
            
            [XmlAttribute("ref_id")]
            public string ReferrenceId
            {
                get { return ref_id; }
                set { ref_id = value; }
            }
            [XmlAttribute("name")]
            public string ComponentName
            {
                get { return name; }
                set { name = value; }
            }
            [XmlAttribute("prefix")]
            public string DefaultPrefix
            {
                get { return prefix; }
                set { prefix = value; }
            }
        }


        private List<ComponentData> componentsList = new List<ComponentData>();

        /// <summary>
        /// XmlElement on a list writes each entry as its own repeated Components element, with no
        /// wrapper element around the group.
        /// </summary>
        [XmlElement("Components")]
        public List<ComponentData> ComponentsList
        {
            get { return componentsList; }
            set { componentsList = value; }
        }
    }
}
