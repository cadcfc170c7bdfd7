// The other half of Stationing: the native region list (station equations) it wraps, its construction, equations
// added by number or name, and the lookups between absolute stations and (station, region) pairs that StationingByIndex
// and StationingByName expose. The lookups are native work reached through NativeLinearGeometry.
using System;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class Stationing
    {
        /// <summary>
        /// Chains to the parameterless constructor, then creates the native region list that every
        /// member below reads through m_regionList; GC.KeepAlive keeps this object reachable until
        /// the native call has returned and the field is set.
        /// </summary>
        protected unsafe Stationing(double totalLength, bool useNames) : this()
        {
            m_regionList = NativeLinearGeometry.CreateRegionList(totalLength, useNames);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Finalizer path: Dispose is called with false, as the standard dispose pattern does from
        /// a finalizer.
        /// </summary>
        ~Stationing()
        {
            Dispose(false);
        }

        /// <summary>Number of regions (one more than the station equations).</summary>
        public unsafe int Count
        {
            get
            {
                // KeepAlive after the native call stops the finalizer from clearing and releasing
                // m_regionList while native code is still reading it; each native call below
                // follows the same pattern.
                var count = NativeLinearGeometry.RegionListGetCount(m_regionList);
                GC.KeepAlive(this);
                return count;
            }
        }

        /// <summary>The region of the given (1-based) index with the station it starts at.</summary>
        public StationRegion Item(int index)
        {
            // The inner StationRegion only carries the index, since GetRegionsStartingStation
            // reads only Region; Item(2) returns (starting station of region 2, 2).
            return new StationRegion(GetRegionsStartingStation(new StationRegion(0.0, index)), index);
        }

        /// <summary>
        /// An unnamed equation passes a null name down to the native list.
        /// </summary>
        protected void Add(double absoluteStation, double equivalentStation)
        {
            Add(absoluteStation, equivalentStation, null);
        }

        protected unsafe void Add(double absoluteStation, double equivalentStation, string name)
        {
            // fixed pins the string so the native side gets a stable pointer; a null name pins to
            // a null pointer.
            fixed (char* nameP = name)
                NativeLinearGeometry.RegionListAdd(m_regionList, absoluteStation, equivalentStation, nameP);
            GC.KeepAlive(this);
        }

        protected unsafe StationRegion GetStationRegionFromAbsStation(double absoluteStation, double epsilon)
        {
            // The native lookup returns the station and the region index through the out
            // parameters; epsilon is passed on as the tolerance for the lookup.
            NativeLinearGeometry.RegionListGetStationRegion(m_regionList, absoluteStation, epsilon, out double station, out int region);
            GC.KeepAlive(this);
            return new StationRegion(station, region);
        }

        protected StationRegion GetStationRegionFromAbsStation(double absoluteStation)
        {
            // Uses the shared tolerance Base.__TOL__ as epsilon.
            return GetStationRegionFromAbsStation(absoluteStation, Base.__TOL__);
        }

        protected unsafe string GetRegionNameFromIndex(int index)
        {
            char* name = NativeLinearGeometry.RegionListGetNameFromIndex(m_regionList, index);
            GC.KeepAlive(this);
            // A null pointer becomes a null string; otherwise the characters up to the terminating
            // null are copied into a new managed string.
            return name == null ? null : new string(name);
        }

        protected unsafe int GetRegionIndexFromName(string name)
        {
            fixed (char* nameP = name)
            {
                var index = NativeLinearGeometry.RegionListGetIndexFromName(m_regionList, nameP);
                GC.KeepAlive(this);
                return index;
            }
        }

        protected unsafe double GetAbsStationFromStationRegion(StationRegion stationRegion)
        {
            // The last argument is false here; GetAbsStationFromStationRegionFixRegion makes the
            // same call with true.
            var station = NativeLinearGeometry.RegionListGetAbsStation(m_regionList, stationRegion.Station, stationRegion.Region, false);
            GC.KeepAlive(this);
            return station;
        }

        /// <summary>As GetAbsStationFromStationRegion, for a station that lies in no region too.</summary>
        protected unsafe double GetAbsStationFromStationRegionFixRegion(StationRegion stationRegion)
        {
            var station = NativeLinearGeometry.RegionListGetAbsStation(m_regionList, stationRegion.Station, stationRegion.Region, true);
            GC.KeepAlive(this);
            return station;
        }

        protected unsafe int[] GetRegionsContainingStation(double station)
        {
            // The buffer has one slot per region (Count), which bounds how many indices the native
            // call may write.
            var indices = new int[Count];
            int found;
            fixed (int* indicesP = indices)
                found = NativeLinearGeometry.RegionListGetRegionsContainingStation(m_regionList, station, indicesP, indices.Length);
            GC.KeepAlive(this);
            // Clamps the native count to 0..buffer length before trimming: with Count 3 and found
            // 2 the result holds the first two indices, and a negative count gives an empty array.
            Array.Resize(ref indices, Math.Max(0, Math.Min(found, indices.Length)));
            return indices;
        }

        protected unsafe double GetRegionsStartingAbsoluteStation(StationRegion stationRegion)
        {
            var station = NativeLinearGeometry.RegionListGetStartingAbsoluteStation(m_regionList, stationRegion.Region);
            GC.KeepAlive(this);
            return station;
        }

        protected unsafe double GetRegionsStartingStation(StationRegion stationRegion)
        {
            var station = NativeLinearGeometry.RegionListGetStartingStation(m_regionList, stationRegion.Region);
            GC.KeepAlive(this);
            return station;
        }

        protected unsafe double GetRegionsStartingStationFromAbsStation(double absoluteStation)
        {
            var station = NativeLinearGeometry.RegionListGetStartingStationFromAbsStation(m_regionList, absoluteStation);
            GC.KeepAlive(this);
            return station;
        }

        protected unsafe double GetRegionsLengthFromStartToAbsStation(double absoluteStation)
        {
            var length = NativeLinearGeometry.RegionListGetLengthFromStartToAbsStation(m_regionList, absoluteStation);
            GC.KeepAlive(this);
            return length;
        }

        private unsafe void DisposeNative()
        {
            // The field is cleared before the release, so a second call, or a later
            // FinalizeNative, sees null and releases nothing again.
            IBcRegionList* regions = m_regionList;
            m_regionList = null;
            if (regions != null)
                NativeLinearGeometry.Release(regions);
        }

        private unsafe void FinalizeNative()
        {
            IBcRegionList* regions = m_regionList;
            m_regionList = null;
            // The reference is removed through the marshaller only when one exists; without a
            // marshaller the pointer is just dropped.
            if (regions != null && m_marshaller != null)
                Module1._removeRef(m_marshaller, regions);
        }
    }
}
