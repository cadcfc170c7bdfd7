// Stand-in for Autodesk.Civil.Runtime.ParamString: a text subassembly parameter.
namespace Autodesk.Civil.Runtime
{
    public class ParamString : Param<string>
    {
        internal ParamString(string key, string value) : base(key, value) { }
    }
}
