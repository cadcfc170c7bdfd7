/*
 * Represents a station equation on a stationing entity: a name, an equivalent station value, and
 * an owned StationEquationRule whose DistanceAlongEntry gives the absolute distance along the plan
 * line. AbsoluteStation reads and writes through that rule's entry. SyncId joins the parent
 * stationing entity's line SyncId with the name or index of the station region found at that
 * absolute station. The parent is read from ParentStationEntityHolder, which the constructors do
 * not fill, so it must be assigned before SyncId or the integrity check can succeed.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public class StationEquation : Entity
    {
        #region Member variables
        private IObjectHolder m_parentStationEntityHolder = new ObjectHolder(); // strong reference to StationRule
        private IObjectHolder m_stationEquationRuleHolder = new ObjectHolder(); // strong reference to StationEquationRule
        private string m_name;
        private double m_equivalentStation;
        #endregion

        #region Constructors
        /// <summary>
        /// This protected constructor is needed for Xml deserialization.
        /// </summary>
        protected StationEquation()
        { }

        internal static StationEquation Create()
        {
            return new StationEquation();
        }

        /// <summary>
        /// Only the linear entity is taken from stationEntity; if it is not a LinearEntity2dInPlan,
        /// the cast passes null to the rule.
        /// </summary>
        internal StationEquation(StationingEntity stationEntity, DistanceAlongEntry distanceAlong, double equivalentStation, string name)
        {
            StationEquationRuleHolder.ObjectReference = new StationEquationRule(distanceAlong, stationEntity.LinearEntity as LinearEntity2dInPlan);
            m_equivalentStation = equivalentStation;
            m_name = name;
        }

        #endregion
        #region Accessors
        /// <summary>
        /// Name of this equation
        /// </summary>
        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        /// <summary>
        /// Station value at this station equation
        /// </summary>
        public double EquivalentStation
        {
            get { return m_equivalentStation; }
            set { m_equivalentStation = value; }
        }

        /// <summary>
        /// Absolute station value at this station equation
        /// </summary>
        public double AbsoluteStation
        {
            // Both accessors go through DistanceAlongEntryReference, which is null when no rule is
            // held, so they throw a NullReferenceException in that case.
            get { return DistanceAlongEntryReference.Value; }
            set { DistanceAlongEntryReference.Value = value; }
        }

        /// <summary>
        /// DistanceAlongEntry reference
        /// </summary>
        public DistanceAlongEntry DistanceAlongEntryReference
        {
            // The rule is looked up on each call, so swapping StationEquationRuleHolder changes
            // the entry returned.
            get
            {
                if (StationEquationRule != null)
                    return StationEquationRule.DistanceEntry;
                return null;
            }
        }

        public StationingEntity ParentStationEntity
        {
            get { return ParentStationEntityHolder.ObjectReference as StationingEntity; }
        }

        public string SyncId
        {
            get  // return station equations parentStation sycnId plus region sycnId the equation in
            {
                string regionName = "";
                // ByName stationing uses the region's name; any other method uses the region's
                // zero-based index as text. For example, line SyncId "A" and region index 2 give
                // "A_2".
                if (ParentStationEntity.StationingMethod == StationingEntity.StationingMethodEnum.ByName)
                {
                    LinearGeometry.StationingByName stationing = ParentStationEntity.Stationing as LinearGeometry.StationingByName;
                    regionName = stationing.GetStationRegionFromAbsStation(this.AbsoluteStation).RegionName;
                }
                else
                {
                    LinearGeometry.StationingByIndex stationing = ParentStationEntity.Stationing as LinearGeometry.StationingByIndex;
                    regionName = stationing.GetStationRegionFromAbsStation(this.AbsoluteStation).RegionIndex.ToString();
                }

                // This concatenation relies on the parent's linear entity SyncId converting to a
                // string.
                return ParentStationEntity.LinearEntity.SyncId + "_" + regionName;
            }
        }
        #endregion

        #region Non public Accessors
        internal IObjectHolder ParentStationEntityHolder
        {
            get { return m_parentStationEntityHolder; }
            set { m_parentStationEntityHolder = value; }
        }

        internal IObjectHolder StationEquationRuleHolder
        {
            get { return m_stationEquationRuleHolder; }
            set { m_stationEquationRuleHolder = value; }
        }
        #endregion

        #region Entity implementation
        /// <summary>
        /// Rule specific instance intergrity checking
        /// </summary>
        /// <param name="report"> Model instance in the scope of Error Checking.
        ///        Implementor can call AddLog to add more logs to the report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // Both checks log errors rather than throw, so a model with an unset parent or rule
            // can still be loaded and reported.
            if (ParentStationEntity == null)
                report.AddLog(true, this, " : Missing ParentStationEntity.");
            if (StationEquationRule == null)
                report.AddLog(true, this, " : Missing StationEquationRule.");
        }
        #endregion
        #region Non Public Accessors
        protected StationEquationRule StationEquationRule
        {
            // Returns null when the holder is empty or holds another type, which the integrity
            // check reports as a missing rule.
            get { return StationEquationRuleHolder.ObjectReference as StationEquationRule; }
        }

        #endregion
    }
}
