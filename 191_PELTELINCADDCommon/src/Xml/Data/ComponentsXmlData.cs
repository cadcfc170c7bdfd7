/*
 * Holds a flat list of components for XML serialization, each with a reference id, name and
 * default prefix stored as attributes. With no XmlRoot attribute, the document element takes the
 * class name.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml.Data
{
    public class ComponentsXmlData
    {
        /// <summary>
        /// There is no wrapper element, so each component is written as its own repeated
        /// &lt;Components&gt; element directly under the root.
        /// </summary>
        [XmlElement("Components")]
        public List<ComponentXmlData> ComponentsList { get => componentsList; set => componentsList = value; }

        List<ComponentXmlData> componentsList = new List<ComponentXmlData>();

        public class ComponentXmlData
        {
            /// <summary>
            /// These backing fields start null, and XmlSerializer leaves out null attributes when
            /// writing.
            /// </summary>
            string ref_id;
            string name;
            string prefix;

            [XmlAttribute("ref_id")]
            public string ReferrenceId
            {
                get
                {
                    return ref_id;
                }
                set
                {
                    ref_id = value;
                }
            }

            [XmlAttribute("name")]
            public string ComponentName
            {
                get
                {
                    return name;
                }
                set
                {
                    name = value;
                }
            }

            [XmlAttribute("prefix")]
            public string DefaultPrefix
            {
                get
                {
                    return prefix;
                }
                set
                {
                    prefix = value;
                }
            }
        }
    }
}
