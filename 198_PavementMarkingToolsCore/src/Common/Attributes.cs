/*
 * A pay item's attributes, all kept as strings; Block.SetXData copies them into "Key=value" xdata
 * entries.
 */
using System.Xml.Serialization;

namespace Common;

public class Attributes {
    public string Id { get; set; }
    public string Description { get; set; }
    public string Layer { get; set; }
    public string Block { get; set; }
    public string BlockScale { get; set; }
    public string BlockLibrary { get; set; }
    public string ComputeMethod { get; set; }
    public string ComputeMethodType { get; set; }
    public string Design { get; set; }
    /// <summary>
    /// Read from an Adhocs wrapper element whose Adhoc children fill the array.
    /// </summary>
    [XmlArray("Adhocs")]
    [XmlArrayItem("Adhoc")]
    public Adhoc[] adhoc { get; set; }
    public string QuantityFactor { get; set; }
}
