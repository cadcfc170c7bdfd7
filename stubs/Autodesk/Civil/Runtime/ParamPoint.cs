// Stand-in for Autodesk.Civil.Runtime.ParamPoint: a marked point passed between subassemblies by name
// (its station, offset and elevation as they were stored).
namespace Autodesk.Civil.Runtime
{
    public class ParamPoint : Param<object>
    {
        public ParamPoint(string key, double station, double offset, double elevation) : base(key, null)
        {
            Station = station; Offset = offset; Elevation = elevation;
        }

        public double Station { get; set; }
        public double Offset { get; set; }
        public double Elevation { get; set; }
    }
}
