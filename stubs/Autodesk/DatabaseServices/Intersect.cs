// Stand-in for Autodesk.AutoCAD.DatabaseServices.Intersect: which of two entities Entity.IntersectWith extends.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum Intersect
    {
        OnBothOperands = 0,
        ExtendThis = 1,
        ExtendArgument = 2,
        ExtendBoth = 3,
    }
}
