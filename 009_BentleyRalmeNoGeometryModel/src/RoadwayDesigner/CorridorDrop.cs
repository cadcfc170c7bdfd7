/*
 * Models a drop along a corridor, kept as a cell interval and a description over a partial
 * horizontal. Its main constructor also creates a CorridorDropRule for this drop and its
 * PartialHorizontal. ParentForEmbedding uses the rule's target corridor as the parent when a rule
 * is present, and the base parent otherwise. The private constructor behind Create passes false to
 * the base, so no new sync id is assigned.
 */
using System;
using System.Xml;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// CorridorDrop is a class used to draw Drop Flowline/Rib.
    /// </summary>
    public class CorridorDrop : BaseCorridorElement
    {
        private CorridorDrop() : base(false) { }
        /// <summary>
        /// Lets internal callers choose whether the base assigns a new sync id.
        /// </summary>
        internal CorridorDrop(bool assignNewSyncId) : base(assignNewSyncId) { }

        internal static CorridorDrop Create() { return new CorridorDrop(); }

        /// <summary>
        /// Create a corridorDrop.
        /// </summary>
        internal CorridorDrop(CivilModel civilModel,GeometricSpace geomSpace, LinearEntity horizontalReference, DistanceDefinition distanceDefintion,
            DistanceEntry interval, string description) : 
            base(civilModel, geomSpace, horizontalReference, distanceDefintion)
        {
            // The new rule is not kept in a local. It reads PartialHorizontal, which the base
            // constructor has already set up because base constructors run before this body.
            new CorridorDropRule(civilModel, this.PartialHorizontal, this);

            // Only the numeric value of the DistanceEntry is stored, so interval must not be null.
            m_interval = interval.Value;
            m_description = description;
        }

        /// <summary>
        /// Cell Interval.
        /// Drop cell will be placed along the path
        /// <see cref="CorridorDrop.PartialHorizontal"/> at distance
        /// <see cref="Interval"/>.
        /// </summary>
        public double Interval
        {
            get { return m_interval; }
            set { m_interval = value; }
        }

        /// <summary>
        /// Description of the corridor drop.
        /// </summary>
        public string Description
        {
            get { return m_description; }
            set { m_description = value; }
        }

        internal virtual void GetXml(XmlDocument irdDocument, XmlNode parentNode)
        {
        }

        internal override void DoNotInheritFromBaseCorridorElementInAnOutsideAssembly()
        {
            throw new NotImplementedException();
        }
        #region Protected Area

        /// <summary> Where to embed. </summary>
        protected override Entity ParentForEmbedding
        {
            get
            {
                // A drop with a rule embeds under that rule's target corridor instead of its
                // default parent.
                if (this.BaseCorridorRule != null) return this.BaseCorridorRule.TargetCorridor;
                return base.ParentForEmbedding;
            }
        }
        #endregion End of Protected Area

        #region Private Area

        private String m_description = null;
        /// <summary>
        /// This default of 25 stays in effect for drops made through Create, until Interval is set.
        /// </summary>
        private double m_interval = 25;
        #endregion Private Area
    }
}
