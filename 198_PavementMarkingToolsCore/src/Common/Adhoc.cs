/*
 * One adhoc property held as text: name, two type strings, locked flag and value.
 */
using System;
using System.Xml.Serialization;

namespace Common;

public class Adhoc {
    public string Name { get; set; }
    public string Type { get; set; }
    public string sType { get; set; }
    public string Locked { get; set; }
    public string Value { get; set; }
}
