using System.Collections;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

using Bentley.RalmeNo.LinearGeometry;

using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Holds the stationing of one plan line: a start station and equations kept sorted by absolute
    /// station.
    /// </summary>
    public sealed class StationingEntity : Entity
    {
        #region Member definition
        /// <summary>
        /// Kept in ascending AbsoluteStation order by the public Add methods; the internal
        /// AddStationEquation(StationEquation) appends without checking.
        /// </summary>
        private IList m_stationEquationList = new ArrayList();
        private StationingMethodEnum m_stationingMethod;
        private IObjectHolder m_linearElementHolder = new ObjectHolder(); // Strong reference to LinearEntity
        private IObjectHolder m_stationingEntityRuleHolder = new ObjectHolder(); // Strong reference to StationingEntityToLinearEntity2dInPlanRule
        #endregion

        #region Constructors

        /// <summary>
        /// This private constructor is needed for Xml deserialization.
        /// </summary>
        private StationingEntity()
        { }

        internal static StationingEntity Create()
        {
            return new StationingEntity();
        }

        /// <param name="startDistance"></param>
        /// <param name="startStation"></param>
        /// <param name="linearEntity"></param>
        /// <param name="stationingMethod"></param>
        internal StationingEntity(DistanceAlongEntry startDistance, StationEntry startStation, LinearEntity2dInPlan linearEntity, StationingMethodEnum stationingMethod)
        {
            m_stationingMethod = stationingMethod;
            m_stationingEntityRuleHolder.ObjectReference = new StationingEntityToLinearEntity2dInPlanRule(startDistance, startStation, linearEntity);
        }
        #endregion

        #region Accessors
        /// <summary>
        /// StationingMethod
        /// </summary>
        public StationingMethodEnum StationingMethod
        {
            get { return m_stationingMethod; }
            internal set { m_stationingMethod = value; }
        }

        /// <summary>
        /// Start Station
        /// </summary>
        public double StartStation
        {
            get
            {
                // The start station is shifted back by the chord distance at the start distance,
                // so stationing begins at distance 0.
                double halfOfSliccedDistance = this.LinearEntity.BaseGeometry.GetChordDistanceFromDistanceAlong(StationRule.StartDistance);
                return StationRule.StartStationEntry.Value - halfOfSliccedDistance;
            }
        }

        /// <summary>
        /// linear stationing object
        /// </summary>
        public Stationing Stationing
        {
            get
            {
                // Rebuilt on every read, so a caller should hold onto the result rather than read
                // this in a loop.
                double slicedEndDistanceAlong = this.LinearEntity.BaseGeometry.GetChordDistanceFromDistanceAlong(this.LinearEntity.BaseGeometry.Length);

                Stationing stationing;
                if (m_stationingMethod == StationingMethodEnum.ByName)
                {
                    stationing = new StationingByName(slicedEndDistanceAlong);
                    (stationing as StationingByName).Add(0.0, StartStation, "");
                }
                else
                {
                    stationing = new StationingByIndex(slicedEndDistanceAlong);
                    (stationing as StationingByIndex).Add(0.0, StartStation);
                }

                // Equations are added in list order, which must be ascending for the regions to be
                // right.
                foreach (StationEquation stationEquation in m_stationEquationList)
                {
                    double slicedDistanceAlong = this.LinearEntity.BaseGeometry.GetChordDistanceFromDistanceAlong(stationEquation.AbsoluteStation);
                    if (m_stationingMethod == StationingMethodEnum.ByName)
                        (stationing as StationingByName).Add(slicedDistanceAlong, stationEquation.EquivalentStation, stationEquation.Name);
                    else
                        (stationing as StationingByIndex).Add(slicedDistanceAlong, stationEquation.EquivalentStation);
                }
                return stationing;
            }
        }

        /// <summary>
        /// Count of StationEquations
        /// </summary>
        public int StationEquationCount
        {
            get { return m_stationEquationList.Count; }
        }

        public LinearEntity2d LinearEntity
        {
            get { return LinearEntityHolder.ObjectReference as LinearEntity2d; }
        }

        /// <summary>
        /// Rule associated with stationing functionality
        /// </summary>
        public StationingEntityToLinearEntity2dInPlanRule StationRule
        {
            get { return (StationingEntityToLinearEntity2dInPlanRule)StationingEntityRuleHolder.ObjectReference; }
        }

        public DPoint3d StartPoint
        {
            get { return this.LinearEntity.BaseGeometry.GetPointAtDistanceOffset(StationRule.StartDistance, 0).Coordinates; }
        }

        public SyncId SyncId
        {
            get { return this.LinearEntity.SyncId; }
        }
        #endregion

        #region Non public Accessors
        internal IObjectHolder StationingEntityRuleHolder
        {
            get { return m_stationingEntityRuleHolder; }
            set { m_stationingEntityRuleHolder = value; }
        }

        internal IList StationEquationList
        {
            get { return m_stationEquationList; }
            set { m_stationEquationList = value; }
        }

        internal IObjectHolder LinearEntityHolder
        {
            get { return m_linearElementHolder; }
            set { m_linearElementHolder = value; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Removes the StationEquation from this StationRule.
        /// </summary>
        /// <param name="index"></param>
        public void RemoveStationEquation(int index)
        {
            m_stationEquationList.RemoveAt(index);
        }

        /// <summary>
        /// Removes the StationEquation from this StationRule.
        /// </summary>
        /// <param name="stationEquation"></param>
        public void RemoveStationEquation(StationEquation stationEquation)
        {
            m_stationEquationList.Remove(stationEquation);
        }

        /// <summary>
        /// Gets the index of the specified StationEquation.
        /// </summary>
        /// <param name="stationEquation"></param>
        /// <returns></returns>
        public int GetIndexOf(StationEquation stationEquation)
        {
            return m_stationEquationList.IndexOf(stationEquation);
        }

        /// <summary>
        /// Gets the StationEquation at the specified index.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public StationEquation GetStationEquation(int index)
        {
            return m_stationEquationList[index] as StationEquation;
        }

        /// <summary>
        /// Adds a StationEquation to the StationRule.
        /// </summary>
        /// <param name="stationEquation"></param>
        /// <returns></returns>
        internal int AddStationEquation(StationEquation stationEquation)
        {
            // Appends without checking order or name; callers must already keep the list sorted.
            m_stationEquationList.Add(stationEquation);
            return m_stationEquationList.Count - 1;
        }

        /// <summary>
        /// Determines whether duplicate names are supported for stationing
        /// </summary>
        /// <returns></returns>
        private bool IsSupportDuplicateName()
        {
            // Duplicate names are off unless the variable is defined and parses to a non-zero
            // integer; a non-numeric value counts as off.
            string configurationVar = "CIVIL_ENABLE_DUPLICATENAME_STATIONING";
            if (!ConfigurationManager.IsVariableDefined(configurationVar))
                return false;
            int value;
            if (int.TryParse(ConfigurationManager.GetVariable(configurationVar), out value))
            {
                if (value == 0)
                    return false;
                else
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Check whether the station and name are valid.
        /// </summary>
        /// <param name="absoluteStation"></param>
        /// <param name="equivalentStation"></param>
        /// <param name="name"></param>
        /// <returns></returns>
        private bool CheckValidityByNameAndStation(double absoluteStation, double equivalentStation, string name)
        {
            // optional support for duplicate equation names
            if (IsSupportDuplicateName())
            {
                // Index of the last equation that already uses this name, or -1 if none does.
                int rightUseLastEquationIndex = -1;
                int index = 0;
                foreach (StationEquation stationEquation in m_stationEquationList)
                {
                    if (stationEquation.Name == name)
                        rightUseLastEquationIndex = index;
                    index++;
                }
                // A name not yet used is always accepted.
                if (rightUseLastEquationIndex == -1)
                    return true;

                StationingByName stationingByName = Stationing as StationingByName;
                double regionsStartStation = 0;
                if (stationingByName != null)
                {
                    StationRegionByName region = stationingByName.GetStationRegionFromAbsStation(absoluteStation);
                    regionsStartStation = stationingByName.GetRegionsStartingStationFromAbsStation(absoluteStation);
                }

                int rightUseIndexFromRegionName = 0;
                index = 0;
                foreach (StationEquation stationEquation in m_stationEquationList)
                {
                    // Matched by exact double equality; if nothing matches, the index stays 0.
                    if (stationEquation.EquivalentStation == regionsStartStation)
                    {
                        rightUseIndexFromRegionName = index;
                        break;
                    }
                    index++;
                }

                if (rightUseLastEquationIndex > rightUseIndexFromRegionName)
                {
                    // the current region is partially covered by region used by the duplicate name
                    // for example: 
                    // 1 + 00.00 == 2 + 20.00 EQUATION [Name=m1,RegionName=0]
                    // 0 + 00.00 == 1 + 00.00 EQUATION [Name=m2,RegionName=1]
                    // 2 + 00.00 == 3 + 00.00 EQUATION [Name=m1,RegionName=2]
                    // 4 + 00.00 == 5 + 00.00 EQUATION [Name=m2,RegionName=3]
                    // the region named 2 is partially covered by 3+0 == 3+20&3;
                    // the input station such as 3 + 10.00 == 4 + 00.01 EQUATION [Name=m1,RegionName=2] 
                    NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("DuplicateEquationNameStation"));
                    return false;
                }

                if (rightUseLastEquationIndex == m_stationEquationList.Count - 1)
                {
                    // Reached only with ByName stationing, which makes Stationing return a
                    // StationingByName.
                    StationRegionByName region = stationingByName.GetStationRegionFromAbsStation(absoluteStation);
                    // When the name's last use is the final equation, the new equivalent station
                    // must be above the region's start station.
                    if (equivalentStation <= region.Station)
                    {
                        NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("DuplicateEquationNameStation"));
                        return false;
                    }
                    else
                        return true;
                }
                else
                {
                    // the next region
                    StationEquation stationEquation = m_stationEquationList[rightUseLastEquationIndex + 1] as StationEquation;
                    regionsStartStation = stationingByName.GetRegionsStartingStationFromAbsStation(absoluteStation);
                    // Otherwise the new station must be above the equivalent station of the
                    // equation that follows the name's last use.
                    if (equivalentStation <= stationEquation.EquivalentStation)
                    {
                        NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("DuplicateEquationNameStation"));
                        return false;
                    }
                    else
                        return true;
                }
            }

            // default: can't add equation with duplicate name
            foreach (StationEquation stationEquation in m_stationEquationList)
            {
                if (stationEquation.Name == name)
                {
                    NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("DuplicateEquationName"));
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Adds  StationEquation to StationRule.
        /// </summary>
        /// <param name="dist">DistanceAlongEntry associated with new StationEquation</param>
        /// <param name="equivalentStation">Station associated with the new StationEquation</param>
        /// <param name="name">Name associated with new StationEquation's regions name</param>
        /// <returns> -1 if failed; index of StationEquation if successful </returns>
        public int AddStationEquation(DistanceAlongEntry dist, double equivalentStation, string name)
        {
            /* Constrain the followings in construction
             * 1) can't add equation with duplicate region name
             * 2) assumes stations are to be increasing with absolulte stations*/
            LinearPoint absPoint = LinearEntity.BaseGeometry.GetPointAtDistanceOffset(dist.Value, 0.0);
            // Measured along the base geometry, the same scale as the AbsoluteStation values used
            // to keep the list sorted.
            double absoluteStation = absPoint.DistanceAlong;
            // A point beyond the element's ends is rejected with a message and -1, and nothing is
            // added.
            if (absPoint.IsOnExtension == true)
            {
                NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("AbsoluteStationLessThanLength"));
                return -1;
            }

            if (m_stationingMethod == StationingMethodEnum.ByName)
            {
                // An empty name is allowed only for an equation at distance 0.
                if (name.Length == 0 && dist.Parameter.DistanceAlong != 0.0)
                {
                    NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("NoEquationName"));
                    return -1;
                }
                if (false == CheckValidityByNameAndStation(absoluteStation, equivalentStation, name))
                    return -1;
            }

            // Inserts before the first equation with a larger absolute station; an equal one goes
            // after, keeping the order of insertion.
            for (int i = 0; i < StationEquationCount; i++)
            {
                double absPrev = GetStationEquation(i).AbsoluteStation;
                if (absPrev > absoluteStation)
                {
                    m_stationEquationList.Insert(i, new StationEquation(this, dist, equivalentStation, name));
                    return i;
                }
            }
            return AddStationEquation(new StationEquation(this, dist, equivalentStation, name));
        }

        /// <summary>
        /// Adds an  InternalStationEquation to StationRule.
        /// </summary>
        /// <param name="dist">DistanceAlongEntry associated with new InternalStationEquation</param>
        /// <param name="equivalentStation">Station associated with the new InternalStationEquation</param>
        /// <param name="name">Name associated with new InternalStationEquation's regions name</param>
        /// <param name="piPosition">PI position associated with new InternalStationEquation</param>
        /// <param name="delta">Internal angle of new InternalStationEquation</param>
        /// <returns>-1 if failed; index of StationEquation if successful</returns> 
        public int AddInternalStationEquation(DistanceAlongEntry dist, double equivalentStation, string name, DPoint3d piPosition, double delta)
        {
            /* Constrain the followings in construction
             * 1) can't add equation with duplicate names
             * 2) assumes stations are to be increasing with absolulte stations*/

            LinearPoint absPoint = LinearEntity.BaseGeometry.GetPointAtDistanceOffset(dist.Value, 0.0);
            double absoluteStation = absPoint.DistanceAlong;
            if (absPoint.IsOnExtension == true)
            {
                // Same checks as AddStationEquation, but bad input throws instead of returning -1;
                // a name clash still returns -1.
                throw new System.ArgumentException("Absolute station value should be greater than zero and less than element length");
            }

            if (m_stationingMethod == StationingMethodEnum.ByName)
            {
                if (name.Length == 0 && dist.Parameter.DistanceAlong != 0.0)
                    throw new System.ArgumentException("No equation name");
                if (false == CheckValidityByNameAndStation(absoluteStation, equivalentStation, name))
                    return -1;
            }

            for (int i = 0; i < StationEquationCount; i++)
            {
                double absPrev = GetStationEquation(i).AbsoluteStation;
                if (absPrev > absoluteStation)
                {
                    m_stationEquationList.Insert(i, new InternalStationEquation(this, dist, equivalentStation, name, piPosition, delta));
                    return i;
                }
            }
            return AddStationEquation(new InternalStationEquation(this, dist, equivalentStation, name, piPosition, delta));
        }
        #endregion
        #region public enums
        public enum StationingMethodEnum
        {
            ByName,
            ByRegion,
            /// <summary>Stations named by their equation's name (the internal station helper's name for ByName).</summary>
            StationNameIndex = ByName
        }

        #endregion
        /// <summary>
        /// Rule specific instance intergrity checking
        /// </summary>
        /// <param name="report"> Model instance in the scope of Error Checking.
        ///        Implementor can call AddLog to add more logs to the report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (StationRule == null)
                report.AddLog(true, this, this.DebugID + " : Missing StationRule.");
        }
    }
}
