/*
 * Holds one pay item's attributes as XmlSerializer reads them from an Attributes element. Every
 * value stays a string, including the scale and the quantity factor. Block.SetXData copies these
 * fields into the XData of each placed block reference.
 */
using System.Xml.Serialization;

using Autodesk.Aec;
using Autodesk.AutoCAD;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Common;
using System.Windows.Forms;
using Common.AECObjects;
using PlaceBlockGroupCore;

using AcCm = Autodesk.AutoCAD.Colors;

using AD = Autodesk.AutoCAD;
using ADDS = Autodesk.AutoCAD.DatabaseServices;

namespace Common
{
    public class Attributes
    {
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
        /// Backing store for adhoc; it stays null when the XML has no Adhocs element.
        /// </summary>
        Adhoc[] adhocVarField;

        /// <summary>
        /// Serialized as an Adhocs wrapper that holds one Adhoc element per entry. Inside namespace
        /// Common the name Adhoc binds to the Common.Adhoc class declared beside Block, not the one
        /// in Common.AECObjects.
        /// </summary>
        [System.Xml.Serialization.XmlArrayItemAttribute("Adhoc")]
        [System.Xml.Serialization.XmlArrayAttribute("Adhocs")]
        public Adhoc[] adhoc
        {
            get
            {
                return this.adhocVarField;
            }
            set
            {
                this.adhocVarField = value;
            }
        }
        public string QuantityFactor { get; set; }
    }
}
