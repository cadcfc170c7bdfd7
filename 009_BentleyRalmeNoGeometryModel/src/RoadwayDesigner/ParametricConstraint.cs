/*
 * Describes a labeled constraint applied over a station range of a corridor. It carries a type,
 * start and stop values and an enabled flag. The constructor creates a ParametricConstraintRule
 * for this constraint and its PartialHorizontal, then tags the partial horizontal rule with a
 * fixed Guid. The reference surface is not stored on the constraint itself: SurfaceEntity reads
 * and writes it through the element's rule. GetXml serializes the constraint as a
 * LabeledConstraint element with StartStation and StopStation children. It writes nothing when the
 * partial horizontal has no plan geometry of positive length.
 */
using System;
using System.Xml;
using System.Globalization;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// ParametricConstraint.
    /// </summary>
    public sealed class ParametricConstraint : BaseCorridorElement
    {
        /// <summary>
        /// Used only by Create; passes false so the base assigns no new sync id.
        /// </summary>
        private ParametricConstraint() : base(false) { }

        internal static ParametricConstraint Create() { return new ParametricConstraint(); }

        /// <summary>
        /// Create a Parametric Constraint.
        /// </summary>
        internal ParametricConstraint(CivilModel civilModel, PlanSpace geometricSpace, LinearEntity horizontalReference, DistanceDefinition distanceDefintion,
            string label, ParametricConstraintType type, double startValue, double stopValue) : 
            base(civilModel, geometricSpace, horizontalReference, distanceDefintion)
        {
            // The rule is built before the tag is set below, and it is not kept in a local.
            new ParametricConstraintRule(civilModel, this, this.PartialHorizontal);

            m_label = label;
            m_type = type;
            m_startValue = startValue;
            m_stopValue = stopValue;
 
            // Marks the partial horizontal rule with the constraint rule's Guid.
            this.PartialHorizontalRule.SetTag(TAG_ParametricConstraintRule);
        }

        /// <summary>
        /// Tag of the Parametric Constraint rule.
        /// </summary>
        public static readonly Guid TAG_ParametricConstraintRule = new Guid("{8371C544-18DA-4b72-BD93-E4A71CAC2D7C}");

        /// <summary>
        /// Label of the Parametric Constraint.
        /// </summary>
        public string Label
        {
            get { return m_label; }
            set { m_label = value; }
        }

        /// <summary>
        /// Type of the Parametric Constraint.
        /// </summary>
        public ParametricConstraintType Type
        {
            get { return m_type; }
            set { m_type = value; }
        }

        /// <summary>
        /// Enabled flag.
        /// </summary>
        public bool Enabled
        {
            get { return m_bEnabled; }
            set { m_bEnabled = value; }
        }

        /// <summary>
        /// Start value of the Parametric Constraint.
        /// </summary>
        public double StartValue
        {
            get { return m_startValue; }
            set { m_startValue = value; }
        }

        /// <summary>
        /// Stop value of the Parametric Constraint.
        /// </summary>
        public double StopValue
        {
            get { return m_stopValue; }
            set { m_stopValue = value; }
        }

        /// <summary>
        /// Surface Entity for the constraint data.
        /// </summary>
        public SurfaceEntity SurfaceEntity
        {
            // Requires the element's rule to be a ParametricConstraintRule. Otherwise the as-cast
            // gives null and both accessors throw.
            get { return (this.BaseCorridorElementRule as ParametricConstraintRule).ReferenceSurfaceEntity; }
            set { (this.BaseCorridorElementRule as ParametricConstraintRule).SetReferenceSurfaceEntity(value); }
        }


        #region Private Area

        private string m_label = "";
        private ParametricConstraintType m_type = ParametricConstraintType.PCDistance;
        /// <summary>
        /// Both values default to 0 until the constructor or a setter assigns them.
        /// </summary>
        private double m_startValue, m_stopValue;
        private bool m_bEnabled = true;
        private IObjectHolder m_surfaceHolder = new ObjectHolder();
        #endregion

        #region Internal Area

        /// <summary/>
        internal void GetXml(IObjectTracker objectSpace, XmlDocument irdDocument, XmlNode parentNode)
        {
            // A missing partial horizontal, missing plan geometry, or zero length leaves
            // parentNode untouched.
            if (this.PartialHorizontal != null && this.PartialHorizontal.PlanGeometry != null && this.PartialHorizontal.PlanGeometry.Length > 0)
            {
                XmlElement labeledConstraintEle = irdDocument.CreateElement("LabeledConstraint");
                parentNode.AppendChild(labeledConstraintEle);

                labeledConstraintEle.SetAttribute("label", m_label);
                // The type is written as its integer value, so PCSlope becomes "2".
                labeledConstraintEle.SetAttribute("type", ((int)m_type).ToString());
                // Written as bool.ToString output, "True" or "False".
                labeledConstraintEle.SetAttribute("enabled", m_bEnabled.ToString());

                if (this.m_type != ParametricConstraintType.PCSurface)
                {
                    // Invariant culture keeps the decimal point fixed, so 2.5 is written "2.5" in
                    // any locale.
                    labeledConstraintEle.SetAttribute("startValue", m_startValue.ToString(CultureInfo.InvariantCulture));
                    labeledConstraintEle.SetAttribute("stopValue", m_stopValue.ToString(CultureInfo.InvariantCulture));
                }
                else
                {
                    // For PCSurface, startValue holds the surface name, or an empty string with no
                    // surface, and stopValue is omitted.
                    String surfaceName = "";
                    if (this.SurfaceEntity != null)
                    {
                        surfaceName = this.SurfaceEntity.Name;
                    }
                    labeledConstraintEle.SetAttribute("startValue", surfaceName);
                }

                XmlElement startStationEle = irdDocument.CreateElement("StartStation");
                labeledConstraintEle.AppendChild(startStationEle);
                // SetStationEle fills each station element from BaseHorizontal and the element's
                // start or stop station.
                BaseCorridorRule.SetStationEle(startStationEle, this.BaseHorizontal, this.StartStation);

                XmlElement stopStationEle = irdDocument.CreateElement("StopStation");
                labeledConstraintEle.AppendChild(stopStationEle);
                BaseCorridorRule.SetStationEle(stopStationEle, this.BaseHorizontal, this.StopStation);
            }
        }

        internal override void DoNotInheritFromBaseCorridorElementInAnOutsideAssembly()
        {
            throw new NotImplementedException();
        }


        #endregion End of Internal Area

        #region ParametricConstraintType
        /// <summary/>
        public enum ParametricConstraintType
        {
            /// <summary/>
            PCDistance = 1,
            /// <summary/>
            PCSlope = 2,
            /// <summary/>
            PCAngle = 3,
            /// <summary/>
            PCSurface = 4
        }
        #endregion
    }
}
