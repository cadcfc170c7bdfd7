/*
 * Defines the XML shape of saved pavement-marking settings: a flat object whose public properties
 * XmlSerializer writes as child elements of a PavementMarkingSettings root, and from which it
 * reads them back. The values fall into separation, striping and diverge groups. Nearly every
 * value is kept as text, including distances, angles, spacings, points and element ids, so the
 * code that fills or reads the object must convert it to numbers or points. Only the stripe check
 * boxes and the equal-distances flag are booleans.
 */
using Autodesk.AutoCAD.Internal;
using System.Xml;
using System.Xml.Serialization;
namespace PavementMarkingToolsCore
{
    /// <summary>
    /// Each property names its XML element explicitly, so renaming a property leaves the XML
    /// unchanged. Changing an ElementName changes which element is read, and files written with the
    /// old name no longer fill that property.
    /// </summary>
    [System.Serializable]
    [XmlRoot(ElementName = "PavementMarkingSettings")]
    public class PMTSerialize
    {
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor. It leaves any property whose
        /// element is absent at its default, so strings read back as null and booleans as false.
        /// </summary>
        public PMTSerialize() { }

        /// <summary>
        /// Kept as free text; nothing here parses or formats it.
        /// </summary>
        [XmlElement(ElementName = "Date")]
        public string Date { get; set; }

        //Separation
        [XmlElement(ElementName = "SeparationPayitemDisplay")]
        public string SeparationPayitemDisplay { get; set; }
        /// <summary>
        /// Distance and angle are strings, so a value that is not a number is only caught where a
        /// caller converts it.
        /// </summary>
        [XmlElement(ElementName = "SeparationDistance")]
        public string SeparationDistance { get; set; }
        [XmlElement(ElementName = "SeparationAngle")]
        public string SeparationAngle { get; set; }
        [XmlElement(ElementName = "SeparationAngleType")]
        public string SeparationAngleType { get; set; }
        [XmlElement(ElementName = "SeparationPlacementMethod")]
        public string SeparationPlacementMethod { get; set; }
        /// <summary>
        /// Element ids and points are stored as text in whatever form the caller writes, and are
        /// read back as the same text.
        /// </summary>
        [XmlElement(ElementName = "userSeparationElement1Id")]
        public string userSeparationElement1Id { get; set; }
        [XmlElement(ElementName = "userSeparationStartPoint")]
        public string userSeparationStartPoint { get; set; }
        [XmlElement(ElementName = "userSeparationEndPoint")]
        public string userSeparationEndPoint { get; set; }
        [XmlElement(ElementName = "userSeparationElement2Id")]
        public string userSeparationElement2Id { get; set; }

        //Stripes
        [XmlElement(ElementName = "StripingPayItemDisplay00")]
        public string StripingPayItemDisplay00 { get; set; }
        /// <summary>
        /// The pay-item displays use the suffixes 00 to 05, which makes six slots.
        /// </summary>
        [XmlElement(ElementName = "StripingPayItemDisplay01")]
        public string StripingPayItemDisplay01 { get; set; }
        [XmlElement(ElementName = "StripingPayItemDisplay02")]
        public string StripingPayItemDisplay02 { get; set; }
        [XmlElement(ElementName = "StripingPayItemDisplay03")]
        public string StripingPayItemDisplay03 { get; set; }
        [XmlElement(ElementName = "StripingPayItemDisplay04")]
        public string StripingPayItemDisplay04 { get; set; }
        [XmlElement(ElementName = "StripingPayItemDisplay05")]
        public string StripingPayItemDisplay05 { get; set; }
        [XmlElement(ElementName = "userStripingMethod")]
        public string userStripingMethod { get; set; }
        /// <summary>
        /// The spacings use the same 00 to 05 suffixes as the pay-item displays.
        /// </summary>
        [XmlElement(ElementName = "StripingSpacing00")]
        public string StripingSpacing00 { get; set; }
        [XmlElement(ElementName = "StripingSpacing01")]
        public string StripingSpacing01 { get; set; }
        [XmlElement(ElementName = "StripingSpacing02")]
        public string StripingSpacing02 { get; set; }
        [XmlElement(ElementName = "StripingSpacing03")]
        public string StripingSpacing03 { get; set; }
        [XmlElement(ElementName = "StripingSpacing04")]
        public string StripingSpacing04 { get; set; }
        [XmlElement(ElementName = "StripingSpacing05")]
        public string StripingSpacing05 { get; set; }
        /// <summary>
        /// The check boxes run only from 01 to 05; there is no StripeCheckBox00 element.
        /// </summary>
        [XmlElement(ElementName = "StripeCheckBox01")]
        public bool StripeCheckBox01 { get; set; }
        [XmlElement(ElementName = "StripeCheckBox02")]
        public bool StripeCheckBox02 { get; set; }
        [XmlElement(ElementName = "StripeCheckBox03")]
        public bool StripeCheckBox03 { get; set; }
        [XmlElement(ElementName = "StripeCheckBox04")]
        public bool StripeCheckBox04 { get; set; }
        [XmlElement(ElementName = "StripeCheckBox05")]
        public bool StripeCheckBox05 { get; set; }
        /// <summary>
        /// A plain boolean; a file without this element reads back as false.
        /// </summary>
        [XmlElement(ElementName = "MakeAllDistancesEqualCheckBox")]
        public bool MakeAllDistancesEqualCheckBox { get; set; }
        [XmlElement(ElementName = "userStripeElementId")]
        public string userStripeElementId { get; set; }
        [XmlElement(ElementName = "userStripeStartPoint")]
        public string userStripeStartPoint { get; set; }
        [XmlElement(ElementName = "userStripeEndPoint")]
        public string userStripeEndPoint { get; set; }

        //Diverge
        [XmlElement(ElementName = "DivergePayitemDisplay")]
        public string DivergePayitemDisplay { get; set; }
        [XmlElement(ElementName = "DivergeDistance")]
        public string DivergeDistance { get; set; }
        [XmlElement(ElementName = "userDivergeType")]
        public string userDivergeType { get; set; }
        [XmlElement(ElementName = "userDivergeMode")]
        public string userDivergeMode { get; set; }
        [XmlElement(ElementName = "userDivergeElement1Id")]
        public string userDivergeElement1Id { get; set; }
        [XmlElement(ElementName = "userDivergeStartPoint")]
        public string userDivergeStartPoint { get; set; }
        [XmlElement(ElementName = "userDivergeEndPoint")]
        public string userDivergeEndPoint { get; set; }
        [XmlElement(ElementName = "userDivergeElement2Id")]
        public string userDivergeElement2Id { get; set; }
        /// <summary>
        /// These two label values sit in the diverge group and are stored as text, exactly as
        /// given.
        /// </summary>
        [XmlElement(ElementName = "LabelStartPointValueDWG")]
        public string LabelStartPointValueDWG { get; set; }
        [XmlElement(ElementName = "LabelEndPointValueDWG")]
        public string LabelEndPointValueDWG { get; set; }
    }
}
