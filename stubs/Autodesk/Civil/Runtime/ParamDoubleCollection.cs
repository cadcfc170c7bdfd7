// Stand-in for Autodesk.Civil.Runtime.ParamDoubleCollection: the real-number parameters of a subassembly.
namespace Autodesk.Civil.Runtime
{
    public class ParamDoubleCollection : ParamCollection<ParamDouble>
    {
        public ParamDouble Add(string key, double value) => AddOrSet(key, () => new ParamDouble(key, value), p => p.Value = value);

        public double Value(string key) => Item(key).Value;
    }
}
