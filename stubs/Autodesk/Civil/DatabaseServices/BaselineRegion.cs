// Stand-in for Autodesk.Civil.DatabaseServices.BaselineRegion: one region of a corridor baseline, from its start
// to its end station; setting either marks the corridor out of date.
namespace Autodesk.Civil.DatabaseServices
{
    public sealed class BaselineRegion
    {
        private readonly Baseline baseline;
        private readonly int index;
        internal BaselineRegion(Baseline baseline, int index) { this.baseline = baseline; this.index = index; }

        public double StartStation
        {
            get => baseline.Corridor.ReadRegions()[baseline.Index][index][0];
            set => baseline.Corridor.SetRegionStation(baseline.Index, index, 0, value);
        }

        public double EndStation
        {
            get => baseline.Corridor.ReadRegions()[baseline.Index][index][1];
            set => baseline.Corridor.SetRegionStation(baseline.Index, index, 1, value);
        }
    }
}
