/*
 * Describes the XML document, rooted at PavementMarkingSettings, that stores the tool's settings
 * for separation, striping, diverge and end cap paint. Each property maps to an element named in
 * its attribute, so those names form the file format. XmlSerializer ignores elements it does not
 * recognise, so after a rename an older file loads that value as its default. Most values,
 * including distances, points and element ids, are kept as strings and must be parsed by whatever
 * reads them.
 */
using Bentley.Interop.MicroStationDGN;
using System;
using System.Collections.ObjectModel;
using System.Xml.Serialization;

namespace PavementMarkingTool
{
    /// <summary>
    /// XmlSerializer relies on the public get/set properties and the implicit parameterless
    /// constructor; the Serializable attribute plays no part in XML serialization.
    /// </summary>
    [Serializable()]
    [XmlRoot(ElementName = "PavementMarkingSettings")]
    public class PMTSerialize
    {
        //General
        [XmlElement(ElementName = "Date")]
        public string Date { get; set; }

        //Sep
        [XmlElement(ElementName = "SeparationPayitemDisplay")]
        public string SeparationPayitemDisplay { get; set; }
        /// <summary>
        /// Separation values as text: the distance, the angle and its type, and the placement
        /// method, followed by the elements and points the user picked.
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
        /// Element ids and points are saved as strings, so their format is whatever the code that
        /// writes them produces.
        /// </summary>
        [XmlElement(ElementName = "userSeparationElement1Id")]
        public string userSeparationElement1Id { get; set; }
        [XmlElement(ElementName = "userSeparationStartPoint")]
        public string userSeparationStartPoint { get; set; }
        [XmlElement(ElementName = "userSeparationEndPoint")]
        public string userSeparationEndPoint { get; set; }
        [XmlElement(ElementName = "userSeparationElement2Id")]
        public string userSeparationElement2Id { get; set; }

        //Striping
        [XmlElement(ElementName = "StripingPayItemDisplay00")]
        public string StripingPayItemDisplay00 { get; set; }
        /// <summary>
        /// Pay item displays are numbered 00 to 05, one per stripe slot, and the 00 entry sits just
        /// above.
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
        /// Spacings exist for the same six slots, while the striping method above is stored once.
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
        /// Only slots 01 to 05 have a check box, with no StripeCheckBox00. A bool whose element is
        /// missing deserializes as false.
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
        /// <summary>
        /// The diverge group follows the separation pattern: a pay item display, a distance, a type
        /// and a mode, plus the picked elements and points.
        /// </summary>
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

        //End Cap Paint
        [XmlElement(ElementName = "endCapPaintComboBoxSelection")]
        public string endCapPaintComboBoxSelection { get; set; }
        /// <summary>
        /// End cap paint keeps a combo box selection, the label start and end values and a user
        /// offset distance, all as text.
        /// </summary>
        [XmlElement(ElementName = "LabelStartPointValueDWG")]
        public string LabelStartPointValueDWG { get; set; }
        [XmlElement(ElementName = "LabelEndPointValueDWG")]
        public string LabelEndPointValueDWG { get; set; }
        [XmlElement(ElementName = "endCapUserOffsetDistance")]
        public string endCapUserOffsetDistance { get; set; }
        
        /// <summary>
        /// Each extra pay item list is written as a wrapper element with one child per
        /// PavementMarking, and a null list is written as nothing and reads back as null.
        /// PavementMarking is serialized through its public properties, so Common.PayItem must also
        /// be XML-serializable.
        /// </summary>
        [XmlArray(ElementName = "extraEndCapPaintPayItems")]
        [XmlArrayItem("EndCapPaintPayItems")]
        public ObservableCollection<PavementMarking> extraEndCapPaintPayItems { get; set; }

        [XmlArray(ElementName = "extraSeparationPayItems")]
        [XmlArrayItem("SeparationPayItems")]
        public ObservableCollection<PavementMarking> extraSeparationPayItems { get; set; }

        [XmlArray(ElementName = "extraDivergePayItems")]
        [XmlArrayItem("DivergePayItems")]
        public ObservableCollection<PavementMarking> extraDivergePayItems { get; set; }


        /// <summary>
        /// The striping lists are numbered 1 to 6, unlike the 00 to 05 suffixes of the single-value
        /// striping fields, and each list uses its own item element name.
        /// </summary>
        [XmlArray(ElementName = "extraStripingPayItems1")]
        [XmlArrayItem("StripingPayItems1")]
        public ObservableCollection<PavementMarking> extraStripingPayItems1 { get; set; }
        [XmlArray(ElementName = "extraStripingPayItems2")]
        [XmlArrayItem("StripingPayItems2")]
        public ObservableCollection<PavementMarking> extraStripingPayItems2 { get; set; }
        [XmlArray(ElementName = "extraStripingPayItems3")]
        [XmlArrayItem("StripingPayItems3")]
        public ObservableCollection<PavementMarking> extraStripingPayItems3 { get; set; }
        [XmlArray(ElementName = "extraStripingPayItems4")]
        [XmlArrayItem("StripingPayItems4")]
        public ObservableCollection<PavementMarking> extraStripingPayItems4 { get; set; }
        [XmlArray(ElementName = "extraStripingPayItems5")]
        [XmlArrayItem("StripingPayItems5")]
        public ObservableCollection<PavementMarking> extraStripingPayItems5 { get; set; }
        [XmlArray(ElementName = "extraStripingPayItems6")]
        [XmlArrayItem("StripingPayItems6")]
        public ObservableCollection<PavementMarking> extraStripingPayItems6 { get; set; }

    }
}
