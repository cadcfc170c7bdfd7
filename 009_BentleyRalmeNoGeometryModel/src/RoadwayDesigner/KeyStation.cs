/*
 * Represents a station along a reference plan element. The station is held by a KeyStationRule
 * reached through one object holder, and the key station is tied to a corridor through a second
 * holder. Station reads and writes the rule's distance-along entry. AdjustedStation maps that
 * value through the corridor's 2D base horizontal when one exists. Two counters record touches,
 * and KeyStationRule.Evaluate increments the persistence-only counter. GetXml writes a KeyStation
 * element, and the integrity check and Repair both treat a missing corridor rule as an error.
 */
using System.Xml;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.RalmeNo.Geometry.ParametricCell;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public class KeyStation : Entity
    {
        /// <summary>
        /// Both counters start at zero. They change only through Touch, TouchForPersistenceOnly or
        /// their property setters.
        /// </summary>
        private int m_touchCount = 0;
        private int m_touchForPersistenceOnlyCount = 0;
        /// <summary>
        /// CorridorRule reads whatever this holder references. The holder can be replaced only
        /// through CorridorRuleHolder.
        /// </summary>
        private IObjectHolder m_corridorRuleHolder = new ObjectHolder();
        /// <summary>
        /// The constructor that takes a CivilModel fills this holder. Create leaves it as a fresh
        /// holder, to be replaced through KeyStationRuleHolder.
        /// </summary>
        private IObjectHolder m_keyStationRuleHolder = new ObjectHolder();

        ///--------------------------------------------------------------------------
        protected KeyStation()
        {
        }
        ///--------------------------------------------------------------------------
        internal static KeyStation Create()
        {
            // A key station made this way has no rule of its own, so Station reads 0 and
            // StationEntry is null until a rule holder is assigned.
            return new KeyStation();
        }
        ///--------------------------------------------------------------------------
        internal KeyStation(CivilModel civilModel, LinearEntity2dInPlan reference, DistanceAlongEntry distanceAlong)
        {
            // The new rule records the distance entry and constrains a point on the reference at
            // that distance. Station later reads its value back through this rule's
            // ReferenceDistanceAlong.
            m_keyStationRuleHolder.ObjectReference = new KeyStationRule(civilModel, distanceAlong, reference);
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        public double Station
        {
            get
            {
                // With no rule or no entry the getter returns 0. That cannot be told apart from a
                // real station of 0.
                if (KeyStationRule != null && KeyStationRule.ReferenceDistanceAlong != null)
                {
                    return KeyStationRule.ReferenceDistanceAlong.Value;
                }
                return 0;
            }
            set
            {
                // With no rule or no entry, the assigned value is dropped without any error.
                // Otherwise it is written into the rule's entry, so the rule and the station stay
                // in step.
                if (KeyStationRule != null && KeyStationRule.ReferenceDistanceAlong != null)
                {
                    KeyStationRule.ReferenceDistanceAlong.Value = value;
                }
            }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        public double AdjustedStation
        {
            get
            {
                // BaseHorizontal2d is reached only after Has2dHorizontal is checked. Without a 2D
                // horizontal the raw station is returned, so a Station of 150 gives an
                // AdjustedStation of 150.
                if (CorridorRule != null && CorridorRule.Has2dHorizontal)
                {
                    return CorridorRule.BaseHorizontal2d.AdjustDistanceAlongBaseToDistanceAlongExtended(Station);
                }
                return Station;
            }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        public DistanceAlongEntry StationEntry
        {
            get
            {
                // The entry is null when there is no rule, and also when the rule has no entry.
                if (KeyStationRule != null)
                {
                    return KeyStationRule.ReferenceDistanceAlong;
                }
                return null;
            }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        public KeyStationRule KeyStationRule
        {
            get
            {
                // The as cast yields null if the holder references anything other than a
                // KeyStationRule, which is why every caller checks for null.
                return m_keyStationRuleHolder.ObjectReference as KeyStationRule;
            }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        public CorridorRule CorridorRule
        {
            get { return m_corridorRuleHolder.ObjectReference as CorridorRule; }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        internal int TouchForPersistenceOnlyCount
        {
            get { return m_touchForPersistenceOnlyCount; }
            set { m_touchForPersistenceOnlyCount = value; }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        internal void Touch()
        {
            // Only increments the counter. Any reading or resetting of it happens through
            // TouchCount.
            m_touchCount++;
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        internal void TouchForPersistenceOnly()
        {
            // KeyStationRule.Evaluate calls this each time the rule is evaluated with this key
            // station attached.
            m_touchForPersistenceOnlyCount++;
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        internal IObjectHolder KeyStationRuleHolder
        {
            get { return m_keyStationRuleHolder; }
            set { m_keyStationRuleHolder = value; }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        internal IObjectHolder CorridorRuleHolder
        {
            get { return m_corridorRuleHolder; }
            set { m_corridorRuleHolder = value; }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        internal void GetXml(XmlDocument irdDocument, XmlNode parentNode)
        {
            // Nothing is appended to parentNode when there is no station entry.
            if (KeyStationRule != null && KeyStationRule.ReferenceDistanceAlong != null)
            {
                XmlElement keyStationEle = irdDocument.CreateElement("KeyStation");
                parentNode.AppendChild(keyStationEle);
                // The raw Station value, not AdjustedStation, is written relative to the
                // corridor's BaseHorizontal.
                BaseCorridorRule.SetStationEle(keyStationEle, CorridorRule.BaseHorizontal, KeyStationRule.ReferenceDistanceAlong.Value);
            }
        }
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // The log flag is passed as true for a key station that has no corridor rule.
            if (CorridorRule == null)
            {
                report.AddLog(true, this, DebugID + " : Orphan corridor ingredient.");
            }
        }

        protected override ReparationStatus Repair()
        {
            // Nothing is actually repaired. A missing corridor rule is reported as SeriousError,
            // and anything else as None.
            if (CorridorRule == null)
            {
                return ReparationStatus.SeriousError;
            }
            return ReparationStatus.None;
        }
    }
}
