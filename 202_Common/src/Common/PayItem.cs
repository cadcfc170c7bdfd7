using Common.AECObjects;
using System.Xml.Serialization;

namespace Common
{
    /// <summary>
    /// Catalogue pay item; all its data sits in the Attributes element.
    /// </summary>
    public class PayItem
    {
        [XmlAttribute]
        public string Icon { get; set; }

        [XmlElement("Attributes")]
        public Attributes attributes { get; set; }

        public PayItem()
        {
        }

        /// <summary>
        /// Gives empty text when attributes is missing, unlike ToString.
        /// </summary>
        public string Description
        {
            get
            {
                if (attributes != null)
                {
                    return attributes.Description;
                }

                return string.Empty;
            }
        }

        public override string ToString()
        {
            // Reads attributes directly, so a pay item without attributes throws here.
            return attributes.Description;
        }
    }

    /// <summary>
    /// Needed to add a no pay item in place cell group dialog. This pay item doesnt have an payitem.payitem part,
    /// just a None or empty string helps create an override ToString method that we need to create a pay item called none
    /// </summary>
    public class NonePayItem : PayItem
    {
        /// <summary>
        /// Empty text so the none entry shows as a blank row in a list.
        /// </summary>
        public override string ToString()
        {
            return string.Empty;
        }
    }
}
