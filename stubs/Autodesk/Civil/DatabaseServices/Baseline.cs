// Stand-in for Autodesk.Civil.DatabaseServices.Baseline: one baseline of a corridor and its regions.
namespace Autodesk.Civil.DatabaseServices
{
    public sealed class Baseline
    {
        internal Baseline(Corridor corridor, int index) { Corridor = corridor; Index = index; }
        internal Corridor Corridor { get; }
        internal int Index { get; }

        public BaselineRegionCollection BaselineRegions => new BaselineRegionCollection(this);
    }
}
