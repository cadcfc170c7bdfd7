// Stand-in for Autodesk.Civil.Runtime.ParamDouble: a real-number subassembly parameter.
namespace Autodesk.Civil.Runtime
{
    public class ParamDouble : Param<double>
    {
        internal ParamDouble(string key, double value) : base(key, value) { }
    }
}
