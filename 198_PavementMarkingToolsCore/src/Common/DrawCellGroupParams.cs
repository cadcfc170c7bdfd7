/*
 * Holds a flat set of numeric, text and flag settings and round-trips them as XML.
 * SerialzeToString writes the whole object through XmlSerializer into a string, and Create reads
 * such a string back into a new instance. Each property maps to an element of the same name under
 * a DrawCellGroup root.
 */
using System;
using System.IO;
using System.Xml.Serialization;

namespace Common
{
  [XmlRoot("DrawCellGroup")]
  [Serializable]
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
    public bool AssocAlignment { get; set; }

    [XmlElement("CenterDisplayMember")]
    public string CenterDisplayMember { get; set; }

    [XmlElement("PayItemDatabaseLocation")]
    public string PayItemDatabaseLocation { get; set; }

    [XmlElement("AECMergeDatabaseLocation")]
    public string AECMergeDatabaseLocation { get; set; }

    [XmlElement("AngleType")]
    public string AngleType { get; set; }

    /// <summary>
    /// XmlSerializer needs this public parameterless constructor to build the object inside Create.
    /// </summary>
    public DrawCellGroupParams()
    {
    }

    /// <summary>
    /// StringWriter reports UTF-16, so the XML declaration at the top of the result names that
    /// encoding.
    /// </summary>
    public string SerialzeToString()
    {
      XmlSerializer xmlSerializer = new XmlSerializer(typeof(DrawCellGroupParams));

      using (StringWriter textWriter = new StringWriter())
      {
        xmlSerializer.Serialize(textWriter, this);
        return textWriter.ToString();
      }
    }

    /// <summary>
    /// Malformed or mismatched XML makes Deserialize throw InvalidOperationException, while missing
    /// elements keep their defaults such as 0, null or false.
    /// </summary>
    public static DrawCellGroupParams Create(string unparsed)
    {
      XmlSerializer xmlSerializer = new XmlSerializer(typeof(DrawCellGroupParams));

      using (StringReader textReader = new StringReader(unparsed))
      {
        return (DrawCellGroupParams)xmlSerializer.Deserialize(textReader);
      }
    }
  }
}
