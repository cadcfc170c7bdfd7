/*
 * Holds a pay item number that is right-padded to ten characters, together with a summarized flag.
 * Equality and hashing use only the padded number and ignore Summarized.
 */
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

[Serializable]
public class PayItemNumber
{
    [XmlAttribute("summarized")]
    public bool Summarized { get; set; } = false;

    private string number = "";

    [XmlElement("Number")]
    public string Number
    {
        get => number;
        // For example, "0102-1" is stored as "0102-1" plus four spaces, so it equals "0102-1 ".
        // Values of ten or more characters are kept unchanged.
        set => number = value.PadRight(10);
    }

    public override int GetHashCode()
    {
        return Number.GetHashCode();
    }

    public override bool Equals(object? obj)
    {
        if (obj is not PayItemNumber item) return false;
        return Number.Equals(item.Number);
    }
}
