/*
 * Stores a speed table's sections and speed limits in untyped lists and exposes them as filtered,
 * station-sorted typed lists used for speed lookups along the alignment. Alignment and geometry
 * come from the driving SpeedTableRule, so both are null when no such rule drives the table. The
 * insert methods look for a section within STATION_TOLERANCE of a station, add or reshape
 * sections, and persist the table, its rule and any changed speeds through the object space passed
 * in. The class also keeps road-definition settings as an XML string, a list of speed columns, a
 * calculated flag and a touch counter.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System;
    using System.Collections;
    using System.Collections.Generic;

    using Bentley.RalmeNo.GeometryModel.SpeedSections;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;

    public sealed class SpeedTable : NamedEntityReferenced, IStationPoints
    {
        private const double m_kmph_to_mps = 0.2777777777777778;
        private int m_touchCount;
        private bool m_isCalculated;
        /// <summary>
        /// Backing store for SpeedSectionList, in insertion order; sorted views are built on
        /// demand.
        /// </summary>
        private IList m_cantSectionListHolder = new ArrayList();
        private IList m_speedColumnList = new ArrayList();
        private IList m_speedLimits = new ArrayList();
        /// <summary>
        /// Written by SaveRoadDefinitionSettings and parsed by LoadRoadDefinitionSettings.
        /// </summary>
        private string m_xmlFragment = string.Empty;
        private string m_speedLimitList = string.Empty;

        private SpeedTable()
        {
        }

        /// <summary>
        /// The only way to construct an instance, since the constructor is private.
        /// </summary>
        internal static SpeedTable Create()
        {
            return new SpeedTable();
        }

        public SpeedTableRule SpeedTableRule
        {
            get
            {
                // Null when the driving rule is absent or is not a SpeedTableRule, which also
                // makes Alignment and Geometry null.
                return this.DrivingRule as SpeedTableRule;
            }
        }

        public LinearEntity2dInPlan Alignment
        {
            get
            {
                return this.SpeedTableRule?.Alignment;
            }
        }

        public LinearElement Geometry
        {
            get
            {
                return this.SpeedTableRule?.Geometry;
            }
        }

        public bool IsCalculated
        {
            get
            {
                return m_isCalculated;
            }
            set
            {
                m_isCalculated = value;
            }
        }

        public string XmlFragment
        {
            get
            {
                return m_xmlFragment;
            }
            set
            {
                m_xmlFragment = value;
            }
        }

        internal string SpeedLimitsText
        {
            get
            {
                return m_speedLimitList;
            }
            set
            {
                m_speedLimitList = value;
            }
        }

        internal IList SpeedLimitList
        {
            get
            {
                return m_speedLimits;
            }
            set
            {
                m_speedLimits = value;
            }
        }

        internal IList SpeedSectionList
        {
            get
            {
                return m_cantSectionListHolder;
            }
            set
            {
                m_cantSectionListHolder = value;
            }
        }

        /// <summary>
        /// A complex geometry yields its sub-elements; anything else yields a one-item list holding
        /// Geometry, even when Geometry is null.
        /// </summary>
        private IEnumerable<LinearElement> GetSubElements()
        {
            var complex = this.Geometry as LinearComplex;
            if (complex != null)
            {
                return new List<LinearElement>(complex.GetSubLinearElements());
            }
            return new List<LinearElement>(new LinearElement[] { this.Geometry });
        }

        /// <summary>
        /// Orders by ascending station. Equal stations compare as 0, and List.Sort is not stable,
        /// so sections on the same station keep no set order.
        /// </summary>
        private static int CompareSections(SpeedSection p1, SpeedSection p2)
        {
            if (p1.Station < p2.Station)
                return -1;
            if (p1.Station > p2.Station)
                return 1;
            return 0;
        }

        private static int CompareSpeedLimits(SpeedLimit s1, SpeedLimit s2)
        {
            if (s1.StartStation < s2.StartStation)
                return -1;
            if (s1.StartStation > s2.StartStation)
                return 1;
            return 0;
        }

        /// <summary>
        /// Counts the raw list, including items that SpeedSections filters out, so it can be larger
        /// than SpeedSections.Count.
        /// </summary>
        public int SpeedSectionCount
        {
            get
            {
                return SpeedSectionList.Count;
            }
        }

        internal int SpeedLimitCount
        {
            get
            {
                return SpeedLimitList.Count;
            }
        }

        public IList<SpeedSection> SpeedSections
        {
            get
            {
                // A new list is built on every call, so changes to it do not reach the table.
                // Non-SpeedSection items and entries whose EntityID contains DELETED_INSTANCE are
                // dropped before sorting.
                List<SpeedSection> sections = new List<SpeedSection>();
                foreach (object item in SpeedSectionList)
                {
                    SpeedSection section = item as SpeedSection;
                    if (section != null && !section.EntityID.Contains("DELETED_INSTANCE"))
                    {
                        sections.Add(section);
                    }
                }
                sections.Sort(CompareSections);
                return sections;
            }
        }

        public IList<SpeedLimit> SpeedLimits
        {
            get
            {
                List<SpeedLimit> limits = new List<SpeedLimit>();
                foreach (object item in SpeedLimitList)
                {
                    SpeedLimit limit = item as SpeedLimit;
                    if (limit != null && !limit.EntityID.Contains("DELETED_INSTANCE"))
                    {
                        limits.Add(limit);
                    }
                }
                limits.Sort(CompareSpeedLimits);
                return limits;
            }
        }

        public bool IsSpeedTableCalculated()
        {
            return IsCalculated;
        }

        public void SetSpeedTableCalculated(bool isCalculated)
        {
            IsCalculated = isCalculated;
        }

        public RoadDefinitionOptions LoadRoadDefinitionSettings()
        {
            RoadDefinitionXML roadDefinitionXml = new RoadDefinitionXML();
            return roadDefinitionXml.LoadRoadDefinition(XmlFragment);
        }

        public void SaveRoadDefinitionSettings(RoadDefinitionOptions settings)
        {
            RoadDefinitionXML roadDefinitionXml = new RoadDefinitionXML();
            XmlFragment = roadDefinitionXml.SaveRoadDefinition(settings);
        }

        public SpeedLimit AddSpeedLimit(double startStation, double endStation, double designSpeed, double acceleration, SpeedLimit.Location location)
        {
            SpeedLimit speedLimit = new SpeedLimit(this, startStation, endStation, Alignment, designSpeed, acceleration, location);
            SpeedLimitList.Add(speedLimit);
            return speedLimit;
        }

        public void RemoveSpeedLimit(SpeedLimit speedLimit)
        {
            if (SpeedLimitList.Contains(speedLimit))
            {
                SpeedLimitList.Remove(speedLimit);
            }
        }

        /// <summary>
        /// Expects sections sorted by station and returns the section whose span, from its station
        /// minus tolerance up to the next station, holds the given station. Example with stations
        /// 0, 100, 200 and startIndex 0: 150 returns the section at 100 with startIndex 1, and 250
        /// returns the section at 200 with startIndex 2. A station before the first section returns
        /// it without moving startIndex. An empty list returns null.
        /// </summary>
        public static SpeedSection LookupSpeedAtStation(IList<SpeedSection> sections, double station, ref int startIndex)
        {
            for (int index = startIndex; index < sections.Count - 1; index++)
            {
                SpeedSection current = sections[index];
                SpeedSection next = sections[index + 1];
                if (index == startIndex && station < current.Station - ComparisonHelpers.STATION_TOLERANCE)
                {
                    return current;
                }
                if (station > current.Station - ComparisonHelpers.STATION_TOLERANCE && station < next.Station)
                {
                    startIndex = index;
                    return current;
                }
            }

            if (sections.Count > 0)
            {
                startIndex = sections.Count - 1;
                return sections[startIndex];
            }
            return null;
        }

        /// <summary>
        /// The search always starts at index 0, and the section after the match (if any) is handed
        /// to the section's own interpolation. Returns 0.0 when no section is found or it has no
        /// design speeds.
        /// </summary>
        public static double DesignSpeedAtStation(IList<SpeedSection> sections, double station, int designSpeedIndex)
        {
            int index = 0;
            SpeedSection section = LookupSpeedAtStation(sections, station, ref index);
            if (section != null && section.DesignSpeeds != null && section.DesignSpeedList.Count > 0)
            {
                SpeedSection nextSection = null;
                if (index + 1 < sections.Count)
                {
                    nextSection = sections[index + 1];
                }
                return section.DesignSpeedAtStation(station, nextSection, designSpeedIndex);
            }
            return 0.0;
        }

        /// <summary>
        /// Example with sections at 0 (60 to 60) and 100 (80 to 80), range 50 to 150: the ends give
        /// 60 and 80, and section 100 lies in range, adding its start 80 and the previous end 60,
        /// so the result is 80.
        /// </summary>
        public double MaxSpeedForRange(double station0, double station1, int designSpeedIndex)
        {
            if (station0 > station1)
            {
                double temp = station0;
                station0 = station1;
                station1 = temp;
            }

            IList<SpeedSection> sections = this.SpeedSections;
            double maxSpeed = Math.Max(DesignSpeedAtStation(sections, station0, designSpeedIndex), DesignSpeedAtStation(sections, station1, designSpeedIndex));
            for (int index = 0; index < sections.Count; index++)
            {
                double station = sections[index].Station;
                if (station >= station0 && station <= station1)
                {
                    maxSpeed = Math.Max(maxSpeed, sections[index].GetDesignSpeedAt(designSpeedIndex).Start);
                    if (index > 0)
                    {
                        maxSpeed = Math.Max(maxSpeed, sections[index - 1].GetDesignSpeedAt(designSpeedIndex).End);
                    }
                }
            }
            return maxSpeed;
        }

        /// <summary>
        /// Unlike SpeedSections, this reads the raw list in insertion order and does not skip
        /// entries marked DELETED_INSTANCE.
        /// </summary>
        public IEnumerable<IStationPoint> StationPoints
        {
            get
            {
                foreach (object item in SpeedSectionList)
                {
                    SpeedSection section = item as SpeedSection;
                    if (section != null && section.StationPoint != null)
                    {
                        yield return section.StationPoint;
                    }
                }
            }
        }

        /// <summary>
        /// Always returns true; the range is 0 to the geometry length, or 0 to 0 when there is no
        /// geometry.
        /// </summary>
        public bool GetStationRange(ref double start, ref double end)
        {
            start = 0.0;
            end = this.Geometry == null ? 0.0 : this.Geometry.Length;
            return true;
        }

        public void RemoveSpeedSection(SpeedSection cantSection)
        {
            if (SpeedSectionList.Contains(cantSection))
            {
                SpeedSectionList.Remove(cantSection);
            }
        }

        /// <summary>
        /// Appends without checking for a section at the same station and without persisting.
        /// </summary>
        public SpeedSection AddSpeedSection(double station, double designSpeed)
        {
            SpeedSection section = new SpeedSection(this, station, Alignment, designSpeed);
            SpeedSectionList.Add(section);
            return section;
        }

        public SpeedSection AddSpeedSection(double station, double designSpeed, double endDesignSpeed)
        {
            SpeedSection section = new SpeedSection(this, station, Alignment, designSpeed, endDesignSpeed);
            SpeedSectionList.Add(section);
            return section;
        }

        /// <summary>
        /// An existing section within tolerance gets its first design speed set to designSpeed at
        /// both start and end. Otherwise a section is added only when the station lies before the
        /// alignment end by more than tolerance. Returns null when neither applies.
        /// </summary>
        public SpeedSection InsertSpeedSection(double station, double designSpeed, IObjectTracker objectSpace)
        {
            SpeedSection existing = FindExistingSpeedSection(station);
            if (existing == null)
            {
                if (station < Alignment.Geometry.EndPoint.DistanceAlong - ComparisonHelpers.STATION_TOLERANCE)
                {
                    SpeedSection section = AddSpeedSection(station, designSpeed);
                    objectSpace.PersistChanges(this);
                    return section;
                }
            }
            else
            {
                DesignSpeed speed = existing.GetDesignSpeedAt(0);
                if (speed != null)
                {
                    speed.Start = designSpeed;
                    speed.End = designSpeed;
                    objectSpace.PersistChanges(existing);
                    objectSpace.PersistChanges(this.DrivingRule);
                    objectSpace.PersistChanges(this);
                    return existing;
                }
            }
            return null;
        }

        /// <summary>
        /// Makes startStation and endStation section boundaries, removes sections strictly between
        /// them and gives the start section startSpeed to endSpeed. Example with sections at 0 and
        /// 300 and an insert from 100 to 200: a section at 200 is added, the one at 100 is added,
        /// and none is removed.
        /// </summary>
        public void InsertSpeedSection(double startStation, double endStation, double startSpeed, double endSpeed, IObjectSpace objectSpace)
        {
            SpeedSection startSection = FindExistingSpeedSection(startStation);
            SpeedSection endSection = FindExistingSpeedSection(endStation);

            if (endSection == null && endStation < Alignment.Geometry.EndPoint.DistanceAlong - ComparisonHelpers.STATION_TOLERANCE)
            {
                endSection = AddSpeedSection(endStation, endSpeed, endSpeed);
                // The new end section takes the speeds of the section before it, so the speed in
                // effect past endStation stays what it was before the insert.
                SpeedSection previousSection = endSection.GetPreviousSection();
                if (previousSection != null)
                {
                    DesignSpeed previousSpeed = previousSection.GetDesignSpeedAt(0);
                    DesignSpeed endSectionSpeed = endSection.GetDesignSpeedAt(0);
                    if (previousSpeed != null && endSectionSpeed != null)
                    {
                        endSectionSpeed.Start = previousSpeed.Start;
                        endSectionSpeed.End = previousSpeed.End;
                        objectSpace.PersistChanges(endSectionSpeed);
                    }
                }
            }

            IList<SpeedSection> sections = this.SpeedSections;
            // Walks a sorted snapshot from last to first, removing only sections more than
            // tolerance inside both ends.
            for (int index = sections.Count; index > 0; index--)
            {
                SpeedSection section = sections[index - 1];
                if (section != startSection && section != endSection &&
                    section.Station > startStation + ComparisonHelpers.STATION_TOLERANCE &&
                    section.Station < endStation - ComparisonHelpers.STATION_TOLERANCE)
                {
                    RemoveSpeedSection(section);
                }
            }

            if (startSection == null)
            {
                AddSpeedSection(startStation, startSpeed, endSpeed);
            }
            else
            {
                DesignSpeed startSectionSpeed = startSection.GetDesignSpeedAt(0);
                if (startSectionSpeed != null)
                {
                    startSectionSpeed.Start = startSpeed;
                    startSectionSpeed.End = endSpeed;
                    objectSpace.PersistChanges(startSectionSpeed);
                }
            }

            objectSpace.PersistChanges(this.DrivingRule);
            objectSpace.PersistChanges(this);
        }

        /// <summary>
        /// Linear scan of the sorted, filtered view; returns the first section strictly within
        /// tolerance of the station, or null.
        /// </summary>
        internal SpeedSection FindExistingSpeedSection(double station)
        {
            foreach (SpeedSection section in this.SpeedSections)
            {
                if (Math.Abs(section.Station - station) < ComparisonHelpers.STATION_TOLERANCE)
                {
                    return section;
                }
            }
            return null;
        }

        /// <summary>
        /// Appends ten columns, a start and an end column for each design-speed index 0 to 4. The
        /// last constructor argument is true only for the index 0 pair. Calling this again appends
        /// duplicates.
        /// </summary>
        internal void AddSpeedColumns()
        {
            m_speedColumnList.Add(new SpeedColumn(0, StringLocalizer.Instance.GetLocalizedString("Speed1"), false, true));
            m_speedColumnList.Add(new SpeedColumn(0, StringLocalizer.Instance.GetLocalizedString("Speed1End"), true, true));
            m_speedColumnList.Add(new SpeedColumn(1, StringLocalizer.Instance.GetLocalizedString("Speed2"), false, false));
            m_speedColumnList.Add(new SpeedColumn(1, StringLocalizer.Instance.GetLocalizedString("Speed2End"), true, false));
            m_speedColumnList.Add(new SpeedColumn(2, StringLocalizer.Instance.GetLocalizedString("Speed3"), false, false));
            m_speedColumnList.Add(new SpeedColumn(2, StringLocalizer.Instance.GetLocalizedString("Speed3End"), true, false));
            m_speedColumnList.Add(new SpeedColumn(3, StringLocalizer.Instance.GetLocalizedString("Speed4"), false, false));
            m_speedColumnList.Add(new SpeedColumn(3, StringLocalizer.Instance.GetLocalizedString("Speed4End"), true, false));
            m_speedColumnList.Add(new SpeedColumn(4, StringLocalizer.Instance.GetLocalizedString("Speed5"), false, false));
            m_speedColumnList.Add(new SpeedColumn(4, StringLocalizer.Instance.GetLocalizedString("Speed5End"), true, false));
        }

        internal IList SpeedColumnList
        {
            get
            {
                return m_speedColumnList;
            }
            set
            {
                m_speedColumnList = value;
            }
        }

        public IEnumerable<SpeedColumn> SpeedColumns
        {
            get
            {
                foreach (SpeedColumn column in m_speedColumnList)
                {
                    yield return column;
                }
            }
        }

        /// <summary>
        /// Yields only start columns that are currently active; end columns are never returned
        /// here.
        /// </summary>
        public IEnumerable<SpeedColumn> ActiveSpeedColumns
        {
            get
            {
                foreach (SpeedColumn column in m_speedColumnList)
                {
                    if (column.CurrentlyActive && !column.EndColumn)
                    {
                        yield return column;
                    }
                }
            }
        }

        /// <summary>
        /// Returns null for an out-of-range index or an item that is not a SpeedColumn.
        /// </summary>
        public SpeedColumn GetSpeedColumn(int index)
        {
            if (index >= 0 && index < m_speedColumnList.Count)
            {
                return m_speedColumnList[index] as SpeedColumn;
            }
            return null;
        }

        internal int TouchCount
        {
            get
            {
                return m_touchCount;
            }
            set
            {
                m_touchCount = value;
            }
        }

        /// <summary>
        /// Only increments the counter; nothing else in this class reads it.
        /// </summary>
        internal void Touch()
        {
            m_touchCount++;
        }
    }
}
