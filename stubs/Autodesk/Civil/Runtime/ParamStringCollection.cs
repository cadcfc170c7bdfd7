// Stand-in for Autodesk.Civil.Runtime.ParamStringCollection: the text parameters of a subassembly.
namespace Autodesk.Civil.Runtime
{
    public class ParamStringCollection : ParamCollection<ParamString>
    {
        public ParamString Add(string key, string value) => AddOrSet(key, () => new ParamString(key, value), p => p.Value = value);

        public string Value(string key) => Item(key).Value;
    }
}
