// Stand-in for Autodesk.AutoCAD.DatabaseServices.DuplicateRecordCloning: what a copy does with a record of the same name.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DuplicateRecordCloning
    {
        NotApplicable = 0,
        Ignore = 1,
        Replace = 2,
        XrefMangleName = 3,
        MangleName = 4,
    }
}
