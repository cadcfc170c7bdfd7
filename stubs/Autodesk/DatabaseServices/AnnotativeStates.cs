// Stand-in for Autodesk.AutoCAD.DatabaseServices.AnnotativeStates: whether an object is annotative.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum AnnotativeStates
    {
        NotApplicable = 0,
        True = 1,
        False = 2,
    }
}
