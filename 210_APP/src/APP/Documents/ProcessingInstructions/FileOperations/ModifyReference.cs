/*
 * Describes a reference-modification instruction in XML. CriteriaNode matches references by
 * logical name, description, file name and model. ModifyNode gives new values for those four and
 * adds true scale, remove path and a list of levels. Each setting is a SettingNode pair of an
 * active flag and a value. Every constructor creates all of its child nodes, so an element missing
 * from the XML leaves an inactive, empty setting rather than null.
 */
namespace APP.Documents.ProcessingInstructions.FileOperations
{
    using System.Xml;

    using System.Xml.Serialization;






    using APP;

    using System.Net.Mail;
    using System.Net.Mime;


    using System.Collections;


    public class ModifyReference : FileOperation
    {

        [XmlElement("Criteria")]
        public CriteriaNode Criteria;

        [XmlElement("Modify")]
        public ModifyNode Modify;

        public ModifyReference()
        {
            Criteria = new CriteriaNode();
            Modify = new ModifyNode();
        }

        public class CriteriaNode
        {
            [XmlElement("Logical")]
            public SettingNode Logical;

            [XmlElement("Description")]
            public SettingNode Description;

            [XmlElement("FileName")]
            public SettingNode FileName;

            [XmlElement("Model")]
            public SettingNode Model;

            public CriteriaNode()
            {
                Logical = new SettingNode();
                Description = new SettingNode();
                FileName = new SettingNode();
                Model = new SettingNode();
            }
        }

        public class ModifyNode
        {
            [XmlElement("Logical")]
            public SettingNode Logical;

            [XmlElement("Description")]
            public SettingNode Description;

            [XmlElement("FileName")]
            public SettingNode FileName;

            [XmlElement("Model")]
            public SettingNode Model;

            [XmlElement("TrueScale")]
            public SettingNode TrueScale;

            [XmlElement("RemovePath")]
            public SettingNode RemovePath;

            /// <summary>
            /// Serializes as a Levels element holding Level children, each read into a LevelNode
            /// with name and value attributes.
            /// </summary>
            [XmlArrayItem("Level", typeof(LevelNode))]
            [XmlArray("Levels")]
            public ArrayList Levels;

            public ModifyNode()
            {
                Logical = new SettingNode();
                Description = new SettingNode();
                FileName = new SettingNode();
                Model = new SettingNode();
                TrueScale = new SettingNode();
                RemovePath = new SettingNode();
                Levels = new ArrayList();
            }
        }

        public class SettingNode
        {
            /// <summary>
            /// The defaults of false and "" are what a missing active or value attribute
            /// deserializes to.
            /// </summary>
            [XmlAttribute("active")]
            public bool Active;

            [XmlAttribute("value")]
            public string Value;

            public SettingNode()
            {
                Active = false;
                Value = "";
            }
        }

        public class LevelNode
        {
            /// <summary>
            /// Each attribute defaults to "" when it is absent from the XML.
            /// </summary>
            [XmlAttribute("name")] public string Name;
            [XmlAttribute("value")] public string Value;

            public LevelNode()
            {
                Name = "";
                Value = "";
            }
        }
    }
}
