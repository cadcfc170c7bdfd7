/*
 * Holds four corridor creation settings as strings and moves them to and from an XML element. Both
 * constructors turn the pivot method into a code string "0" to "6" through
 * ConvertStringToPivotType, while CreateXmlElement turns the code back into its name. The object
 * therefore keeps codes in memory while the XML carries names. An unrecognized pivot name becomes
 * "0" and is later written back as "Crown".
 */
using System.Linq;
using System.Xml;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Geometry.ScalableMesh;

using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.GraphicalFilters;
using Bentley.RalmeNo.Objects.RoadSection;
using Bentley.RalmeNo.Objects.CadSystem;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Dgn;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects.GeometricModel;

using Bentley.RalmeNo.Model.Serialization.Xml;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.DomainModel.Superelevation;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class CreationByCorridorSettings
    {
        private XmlElement m_xmlElement;
        private string m_eSelection = "";
        private string m_lSelection = "";
        private string m_designSpeed = "";
        private string m_pivotMethod = "";
        
        /// <summary>
        /// XmlElement.GetAttribute returns an empty string for a missing attribute, so absent
        /// selections and speed stay empty and an absent pivotMethod maps to "0".
        /// </summary>
        public CreationByCorridorSettings(XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            m_eSelection = m_xmlElement.GetAttribute("eSelection");
            m_lSelection = m_xmlElement.GetAttribute("lSelection");
            m_designSpeed = m_xmlElement.GetAttribute("designSpeed");
            string newType = m_xmlElement.GetAttribute("pivotMethod");
            m_pivotMethod = ConvertStringToPivotType(newType);
        }

        /// <summary>
        /// Here m_xmlElement stays null, and pivot must be a name such as "Inside Edge", not a
        /// code; passing "1" would fall to the default and store "0".
        /// </summary>
        public CreationByCorridorSettings(string eSel, string lSel, string speed, string pivot)
        {
            m_eSelection = eSel;
            m_lSelection = lSel;
            m_designSpeed = speed;
            m_pivotMethod = ConvertStringToPivotType(pivot);
        }

        public string ESelection { get { return m_eSelection; } }
        public string LSelection { get { return m_lSelection; } }
        public string DesignSpeed { get { return m_designSpeed; } }
        public string PivotMethod { get { return m_pivotMethod; } }

        /// <summary>
        /// Builds a CreationByCorridorSettings element in the "OpenRoads" namespace with the four
        /// attributes in a fixed order; the attributes themselves are created with no namespace.
        /// </summary>
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement creationElement = doc.CreateElement("CreationByCorridorSettings", "OpenRoads");

            XmlAttribute attr = doc.CreateAttribute("eSelection");
            attr.Value = m_eSelection;
            creationElement.Attributes.Append(attr);

            attr = doc.CreateAttribute("lSelection");
            attr.Value = m_lSelection;
            creationElement.Attributes.Append(attr);

            attr = doc.CreateAttribute("designSpeed");
            attr.Value = m_designSpeed;
            creationElement.Attributes.Append(attr);

            attr = doc.CreateAttribute("pivotMethod");
            // The stored code goes back to its name so the XML constructor can read it again, e.g.
            // code "1" is written as "Inside Edge" and reads back as "1".
            attr.Value = ConvertPivotTypeToString(m_pivotMethod);
            creationElement.Attributes.Append(attr);

            return creationElement;
        }

        /// <summary>
        /// Matching is exact and case sensitive; any other text, including an empty string or null
        /// (a switch sends null to default), yields "0", the same code as "Crown".
        /// </summary>
        public string ConvertStringToPivotType(string pivotType) // Crown, Inside Edge, Outside Edge, Left Edge, Right Edge, Divided Inside, Centerline
        {
            switch (pivotType)
            {
                case "Crown":
                    return "0";
                case "Inside Edge":
                    return "1";
                case "Outside Edge":
                    return "2";
                case "Left Edge":
                    return "3";
                case "Right Edge":
                    return "4";
                case "Divided Inside":
                    return "5";
                case "Centerline":
                    return "6";
                default:
                    return "0";
            }
        }

        /// <summary>
        /// Inverse of ConvertStringToPivotType for "0" to "6". Any other code yields "Crown", so an
        /// unknown name passed through both conversions ends as "Crown".
        /// </summary>
        public string ConvertPivotTypeToString(string pivotType) //0=Crown, 1=Inside, 2=Outside
        {
            switch (pivotType)
            {
                case "0":
                    return "Crown";
                case "1":
                    return "Inside Edge";
                case "2":
                    return "Outside Edge";
                case "3":
                    return "Left Edge";
                case "4":
                    return "Right Edge";
                case "5":
                    return "Divided Inside";
                case "6":
                    return "Centerline";
                default:
                    return "Crown";
            }
        }
    }
}
