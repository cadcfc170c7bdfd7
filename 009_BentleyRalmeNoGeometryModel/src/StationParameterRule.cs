using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This rule holds a station parameter of a stationing entity. 
    /// It enables to obtain the current value of this parameter, as well as setting its input
    /// station value, and or its corrected station values.
    /// It is a geometric entity
    /// </summary>
    public abstract class StationParameterRule : GeometricEntityReferencingRule
    {
        /// <summary>
        /// A reference entity tag; since only the station parameter exists, its id is 0.
        /// </summary>
        private enum TargetTag
        {
            /// <summary>
            /// Value 0; this is the only target slot, and every add, get and remove in this class
            /// goes through it.
            /// </summary>
            TargetParameter,
        }

        /// <summary>
        /// Constructs the target StationParameter
        /// </summary>
        /// <returns></returns>
       public abstract StationParameter ConstructTarget();

        /// <summary>
        /// Default constructor
        /// </summary>
        internal StationParameterRule()
        {
        }

        /// <summary>
        /// constructor which creates a station parameter
        /// </summary>
        /// <param name="targetStationParameter"></param>
        public StationParameterRule(StationParameter targetStationParameter)
        {
            // Registered as mandatory, so the rule requires this target to exist.
            AddMandatoryTargetEntity((uint)TargetTag.TargetParameter, targetStationParameter);
        }

        /// <summary>
        /// returns the target station parameter
        /// </summary>
        public StationParameter TargetStationParameter
        {
            get 
            {
                // The tag is cast to int here but to uint elsewhere; both give slot 0.
                return GetTargetEntity<StationParameter>((int)TargetTag.TargetParameter);
            }
        }

       /// <summary>
       /// replaces the target station parameter with a new one holding the given station
       /// </summary>
       /// <param name="station"></param>
       public void SetTargetStationParameter(double station)
        {
            // The old parameter is removed first so that the slot ends up holding just the new
            // one; removal and add go together.
            RemoveTargetEntities((uint)TargetTag.TargetParameter);

            // A fresh parameter object replaces the old one instead of changing its value, unlike
            // SetStationParameter, which edits the existing object in place.
            AddMandatoryTargetEntity((uint)TargetTag.TargetParameter, new StationParameter(station));
        }
        
        /// <summary>
        /// Sets the corrected stationparameter(s), the input station parameter remains unchanged
        /// </summary>
        /// <param name="station"></param>
        protected void SetStationParameter(IObjectTracker objectSpace,double station)
        {
            // Changes the existing target and persists it through the tracker so the change is
            // recorded; objectSpace must not be null.
            TargetStationParameter.Station = station;
            objectSpace.PersistChanges(TargetStationParameter);
        }

        /// <summary>
        /// consistancy checks
        /// </summary>
        /// <param name="report"></param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Unlike the other rules, this check does not call base.CheckIntegrity first.
            if (TargetStationParameter == null)
            {
                report.AddLog(true, this, " : Missing TargetStationParameter.");
            }
        }
    }
}
