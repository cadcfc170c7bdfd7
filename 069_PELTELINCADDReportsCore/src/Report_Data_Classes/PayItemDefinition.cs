/*
 * Maps a PayItems element: a groupId attribute, plus PayItemNumber children that sit directly
 * inside it with no wrapper element.
 */
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

[Serializable]
public class PayItemDefinition
{
    [XmlAttribute("groupId")]
    public string GroupId { get; set; } = "";


    [XmlElement("PayItemNumber")]
    public List<PayItemNumber> PayItemNumbers { get; set; } = new List<PayItemNumber>();
}
