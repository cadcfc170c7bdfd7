using System.Xml;
using System.Xml.Schema;
using System.IO;

//-----------------------------------------------------------------------//

namespace Peltelin.Helpers
{
  /// <summary>
  /// Simple helper class used to validate a specified XML string against
  ///   the specified XSD document/string.
  /// </summary>
  public class SimpleValidate
  {
    /// <summary>
    /// Collects every validation message; it is never cleared, so a second call on the same
    /// instance returns the earlier messages as well.
    /// </summary>
    string Errors = "";

    /// <summary>
    /// Constructor
    /// </summary>
    public SimpleValidate() { }

    /// <summary>
    /// Validates the XML against the given XSD
    /// </summary>
    /// <param name="xml_string">XML string to be validated</param>
    /// <param name="xsd_string">XSD to validate XML against</param>
    /// <returns>Error messages or "" if no errors</returns>
    public string ValidateXML(string xml_string, string xsd_string)
    {
      XmlTextReader xtr = new XmlTextReader(new StringReader(xml_string));
      // A null resolver stops the reader from fetching external entities or DTDs while parsing the
      // text.
      xtr.XmlResolver = null;
      XmlValidatingReader vr = new XmlValidatingReader(xtr);
      vr.XmlResolver = null;

      vr.ValidationType = ValidationType.Schema;

      XmlSchema xs = new XmlSchema();
      // Schema syntax errors throw here, since no handler is passed to XmlSchema.Read.
      xs = XmlSchema.Read(new StringReader(xsd_string), null);
      vr.Schemas.Add(xs);

      ValidationEventHandler handler = new ValidationEventHandler(ValidateHandler);
      vr.ValidationEventHandler += handler;
      while (vr.Read());
      return Errors;
    }

    /// <summary>
    /// Validation event handler
    /// </summary>
    /// <param name="sender">sender object</param>
    /// <param name="args">Validation args (ValidationEventArgs)</param>
    private void ValidateHandler(object sender,
                                 ValidationEventArgs args)
    {
      // Each message ends with CRLF, so an empty result means no validation errors.
      Errors += args.Message + "\r\n";
    }
  }
}
