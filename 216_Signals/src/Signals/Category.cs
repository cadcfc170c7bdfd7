/*
 * Maps a category tree for XML serialization: Title, Icon and Description are attributes, and
 * nested Category and PayItem elements fill the two lists. ToString shows the Title.
 */
using System.Collections.Generic;

using System.Xml.Serialization;



namespace Signals

{

    public class Category

    {

        public override string ToString()

        {

            return Title;

        }



        [XmlAttribute]

        public string Title { get; set; }



        [XmlAttribute]

        public string Icon { get; set; }



        [XmlAttribute]

        public string Description { get; set; }



        [XmlElement("Category")]

        public List<Category> Categories { get; set; } = [];



        [XmlElement("PayItem")]

        public List<PayItem> PayItems { get; set; } = [];
    }

}
