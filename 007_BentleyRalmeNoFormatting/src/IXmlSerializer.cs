namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Provides methods for serializing an object to or from an XML representation.  Commonly used with a
    /// <see cref="StructEntry"/> derived class, but can be used with any class.
    /// </summary>
    public interface IXmlSerializer
        {
        /// <summary>
        /// Converts the parameter <paramref name="value"/> into an string of XML.  For example, for an
        /// ObtainPropertiesValidateResults would have the following XML generated:
        /// <code>
        /// &lt;ObtainPropertiesValidateResults>
        ///    &lt;DistanceEntry Result="-3743751" Status="1"/>
        /// &lt;ObtainPropertiesValidateResults/>
        /// </code>
        /// </summary>
        /// <param name="value">The instance of an object to convert to an XML string.</param>
        /// <returns>The XML string representation of an object.</returns> 
        string Serialize (object value);

        /// <summary>
        /// Create an instance an object from an XML string.  For example, for an
        /// DistanceEntry would read the following string:
        /// <code>
        /// &lt;ObtainPropertiesValidateResults>
        ///    &lt;DistanceEntry Result="-3743751" Status="1"/>
        /// &lt;ObtainPropertiesValidateResults/>
        /// </code>
        /// The return class would contain the serialized ObtainPropertiesValidateResult.
        /// </summary>
        /// <param name="oldValue">Any previously constructed instance of the class - never null.</param>
        /// <param name="xml">The XML string form of the document.</param>
        /// <returns>An instance of the class newly constructed from xml if successful, null otherwise.</returns>
        object Deserialize (object oldValue, string xml); 
        }
    }
