// Stand-in for Autodesk.Civil.Runtime.IParam: one named parameter of a subassembly.
namespace Autodesk.Civil.Runtime
{
    public interface IParam
    {
        string Key { get; }
        string DisplayName { get; set; }
        string Description { get; set; }
        ParamAccessType Access { get; set; }
        object ValueObject { get; }
    }
}
