using System.Xml.Serialization;

namespace Common
{
    /// <summary>
    /// The Attributes element of a pay item; every field is read as text, so numeric values such as
    /// QuantityFactor stay as strings.
    /// </summary>
    public class Attributes
    {
        /// <summary>
        /// Specbook Payitem Id
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// Attribute Description
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// The feature will be placed on this level
        /// </summary>
        public string Layer { get; set; }

        /// <summary>
        /// Feature name.  This may or may not be the same as the cell.
        /// </summary>
        public string Block { get; set; }

        /// <summary>
        /// How the borrow feature as to be placed? endPointLocation, Centroid etc?
        /// </summary>
        public string BlockScale { get; set; }

        /// <summary>
        /// CellLibrary name. The cells should be in this dgnlib
        /// </summary>
        public string BlockLibrary { get; set; }

        /// <summary>
        /// Compute method of the pay item.
        /// </summary>
        public string ComputeMethod { get; set; }

        /// <summary>
        /// Compute method type tells place groups how to figure out the quantity for a feature
        /// </summary>
        public string ComputeMethodType { get; set; }

        /// <summary>
        /// "Design" section of the payitem database for that item
        /// "Corridor","Cross Section" etc.
        /// </summary>
        public string Design { get; set; }

        /// <summary>
        /// Property to hold adhoc arrayitems and add customized ones if needed.
        /// This is an array and cannot be deserialized from xml as a List
        /// </summary>
        [XmlArrayItem("Adhoc")]
        [XmlArray("Adhocs")]
        public Adhoc[] adhoc { get; set; }

        /// <summary>
        /// Pi Number to Project quantity conversion for this payitem
        /// </summary>
        public string QuantityFactor { get; set; }
    }
}
