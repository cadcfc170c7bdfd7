// Stand-in for Autodesk.Civil.Runtime.ParamLongCollection: the integer parameters of a subassembly (also its
// logical names, whose value is a ParamLogicalNameType).
namespace Autodesk.Civil.Runtime
{
    public class ParamLongCollection : ParamCollection<ParamLong>
    {
        public ParamLong Add(string key, int value) => AddOrSet(key, () => new ParamLong(key, value), p => p.Value = value);

        public int Value(string key) => Item(key).Value;
    }
}
