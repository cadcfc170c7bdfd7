/*
 * Reads a length unit and two rounding steps from an XML element or from strings. Lengths are
 * converted to and from metric through a SuperElevationHelpers.UnitConverter built for that unit.
 * Cross slopes and stations are rounded to the stored steps. Steps are kept as absolute values,
 * and 0.0 means no rounding. CreateXmlElement omits zero steps, which read back as 0.0, so a write
 * and read keep the same values.
 */
using System;
using System.Linq;
using System.Xml;
using System.Globalization;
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
    public class Units
    {
        public SuperElevationHelpers.UnitConverter m_UnitConverter;

        private XmlElement m_xmlElement;
        private UnitType m_lengthUnit;
        private double m_crossSlopeRoundingValue;
        private double m_stationRoundingValue;

        public Units(XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            // Get the length
            string unitType = m_xmlElement.GetAttribute("length");
            m_lengthUnit = ConvertStringToUnitType(unitType);
            // The converter is created here once and exposed as a public field, so replacing it
            // bypasses LengthUnit.
            m_UnitConverter = new SuperElevationHelpers.UnitConverter(m_lengthUnit);

            // Get the CrossSlope rounding value
            unitType = m_xmlElement.GetAttribute("crossSlopeRoundingValue");
            if (unitType != null && unitType.Length > 0)
            {
                // The absolute value makes a step of -0.5 behave as 0.5, keeping the division in
                // the rounding methods positive.
                m_crossSlopeRoundingValue = Math.Abs(System.Convert.ToDouble(unitType, System.Globalization.CultureInfo.InvariantCulture));
            }
            else
            {
                m_crossSlopeRoundingValue = 0.0;
            }

            // Get the Station rounding value
            unitType = m_xmlElement.GetAttribute("stationRoundingValue");
            if (unitType != null && unitType.Length > 0)
            {
                m_stationRoundingValue = Math.Abs(System.Convert.ToDouble(unitType, System.Globalization.CultureInfo.InvariantCulture));
            }
            else
            {
                m_stationRoundingValue = 0.0;
            }
        }
        /// <summary>
        /// Takes the same values as strings, with m_xmlElement left null; a null or empty step
        /// means no rounding.
        /// </summary>
        public Units(string length, string crossSlopeRV, string stationRV)
        {
            m_lengthUnit = ConvertStringToUnitType(length);
            m_UnitConverter = new SuperElevationHelpers.UnitConverter(m_lengthUnit);

            // Get the CrossSlope rounding value
            if (!string.IsNullOrEmpty(crossSlopeRV))
            {
                m_crossSlopeRoundingValue = Math.Abs(System.Convert.ToDouble(crossSlopeRV, System.Globalization.CultureInfo.InvariantCulture));
            }
            else
            {
                m_crossSlopeRoundingValue = 0.0;
            }

            // Get the Station rounding value
            if (!string.IsNullOrEmpty(stationRV))
            {
                m_stationRoundingValue = Math.Abs(System.Convert.ToDouble(stationRV, System.Globalization.CultureInfo.InvariantCulture));
            }
            else
            {
                m_stationRoundingValue = 0.0;
            }
        }

        public UnitType LengthUnit { get { return m_lengthUnit; } }
        public double ConvertToMetric(double num) { return ( m_UnitConverter.ConvertToMetric(num)); }
        public double ConvertFromMetric(double num) { return (m_UnitConverter.ConvertFromMetric(num) ); }

        public double CrossSlopeRoundingValue { get { return m_crossSlopeRoundingValue; } }
        public double StationRoundingValue { get { return m_stationRoundingValue; } }

        /// <summary>
        /// The step is in percent while the slope is a fraction: a step of 0.5 and slope 0.0234
        /// give 2.34 / 0.5 = 4.68, rounded to 5, and 5 * 0.5 * 0.01 = 0.025.
        /// </summary>
        public double RoundCrossSlope(double dCrossSlope)
        {
            if (m_crossSlopeRoundingValue == 0.0)
            {
                return dCrossSlope;
            }

            // Math.Round uses round-half-to-even by default, so an exact ratio of 2.5 steps rounds
            // to 2, not 3.
            return (Math.Round(100 * dCrossSlope / m_crossSlopeRoundingValue) * m_crossSlopeRoundingValue * 0.01);
        }

        public double RoundStation(double dStation)
        {
            if (m_stationRoundingValue == 0.0)
            {
                return dStation;
            }
            
            // Snaps to the nearest multiple of the step in the station's own units, e.g. step 10
            // turns 1234.5 into 123.45, then 123, then 1230.
            return (Math.Round(dStation / m_stationRoundingValue) * m_stationRoundingValue);
        }

        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement unitsElement = doc.CreateElement("Units", "OpenRoads");

            XmlAttribute attr = doc.CreateAttribute("length");
            attr.Value = ConvertUnitTypeToString(m_lengthUnit);
            unitsElement.Attributes.Append(attr);

            // Zero steps are left out, and the XML constructor reads their absence back as 0.0.
            if (m_stationRoundingValue != 0.0)
            {
                attr = doc.CreateAttribute("stationRoundingValue");
                attr.Value = m_stationRoundingValue.ToString(System.Globalization.CultureInfo.InvariantCulture);
                unitsElement.Attributes.Append(attr);
            }

            if (m_crossSlopeRoundingValue != 0.0)
            {
                attr = doc.CreateAttribute("crossSlopeRoundingValue");
                attr.Value = m_crossSlopeRoundingValue.ToString(System.Globalization.CultureInfo.InvariantCulture);
                unitsElement.Attributes.Append(attr);
            }

            return unitsElement;
        }
        
        /// <summary>
        /// Matching is exact and case sensitive, so "Meter" or "feet" falls back to meters.
        /// </summary>
        public UnitType ConvertStringToUnitType(string length)
        {
            switch (length)
            {
                case "US survey foot":
                    return UnitType.US_SurveyFoot;

                case "meter":
                    return UnitType.Meters;

                case "foot":
                    return UnitType.Foot;

                default:
                    return UnitType.Meters;
            }
        }

        /// <summary>
        /// Any enum value not listed is written as "meter", which reads back as Meters.
        /// </summary>
        public string ConvertUnitTypeToString(UnitType type)
        {
            switch (type)
            {
                case UnitType.US_SurveyFoot: 
                    return "US survey foot";

                case UnitType.Foot: 
                    return "foot";

                case UnitType.Meters:
                    return "meter";

                default:
                    return "meter";
            }
        }
    }
}
