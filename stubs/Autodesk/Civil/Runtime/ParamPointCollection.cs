// Stand-in for Autodesk.Civil.Runtime.ParamPointCollection: the marked points known to the corridor, by name.
namespace Autodesk.Civil.Runtime
{
    public class ParamPointCollection : ParamCollection<ParamPoint>
    {
        public ParamPoint Add(string key, double station, double offset, double elevation) =>
            AddOrSet(key, () => new ParamPoint(key, station, offset, elevation), p => { p.Station = station; p.Offset = offset; p.Elevation = elevation; });
    }
}
