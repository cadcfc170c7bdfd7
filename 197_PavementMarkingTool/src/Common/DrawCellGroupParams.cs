/*
 * Holds the settings for one drawn cell group and converts them to and from XML text.
 * SerialzeToString writes an instance with XmlSerializer under a DrawCellGroup root, with each
 * property as a same-named child element. Create reads such text back into a new instance.
 */
namespace Common;

using System;
using System.IO;
using System.Xml.Serialization;

[Serializable()]
[XmlRoot("DrawCellGroup")]
public class DrawCellGroupParams
{
    [XmlElement("GraphicGroup")]
    public int GraphicGroup { get; set; }
    [XmlElement("ElementId")]
    public string ElementId { get; set; }
    [XmlElement("ViewIndex")]
    public int ViewIndex { get; set; }
    [XmlElement("PointX")]
    public double PointX { get; set; }
    [XmlElement("PointY")]
    public double PointY { get; set; }
    [XmlElement("PointZ")]
    public double PointZ { get; set; }
    [XmlElement("BeginBuffer")]
    public double BeginBuffer { get; set; }
    [XmlElement("Spacing")]
    public double Spacing { get; set; }
    [XmlElement("SpacingStyle")]
    public string SpacingStyle { get; set; }    
    [XmlElement("CenterCell")]
    public string CenterCell { get; set; }
    [XmlElement("CenterOffset")]
    public double CenterOffset { get; set; }
    [XmlElement("SelectedAlignment")]
    public string SelectedAlignment { get; set; }
    [XmlElement("AssocAlignment")]
    public bool AssocAlignment{ get; set; }
    [XmlElement("CenterDisplayMember")]
    public string CenterDisplayMember { get; set; }
    [XmlElement("PayItemDatabaseLocation")]
    public string PayItemDatabaseLocation { get; set; }
    [XmlElement("AECMergeDatabaseLocation")]
    public string AECMergeDatabaseLocation { get; set; }
    [XmlElement("AngleType")]
    public string AngleType { get; set; }

    /// <summary>
    /// XmlSerializer needs this public parameterless constructor to build the instance during
    /// Create.
    /// </summary>
    public DrawCellGroupParams() { }

    /// <summary>
    /// StringWriter reports UTF-16 encoding, so the XML declaration in the returned text says
    /// utf-16.
    /// </summary>
    public string SerialzeToString()
    {
        XmlSerializer myXmlSerializer = new XmlSerializer(typeof(DrawCellGroupParams));
        using (StringWriter textWriter = new StringWriter())
        {
            myXmlSerializer.Serialize(textWriter, this);
            return textWriter.ToString();
        }
    }

    /// <summary>
    /// Malformed XML or a root other than DrawCellGroup makes Deserialize throw
    /// InvalidOperationException. Elements missing from the text leave their properties at default
    /// values.
    /// </summary>
    public static DrawCellGroupParams Create(string unparsed)
    {
        XmlSerializer xmlSerializer = new XmlSerializer(typeof(DrawCellGroupParams));
        using (StringReader reader = new StringReader(unparsed))
        {
            return (DrawCellGroupParams)xmlSerializer.Deserialize(reader);
        }
    }
}
