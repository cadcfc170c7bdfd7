// Stand-in for Autodesk.Civil.DatabaseServices.Assembly: the named assembly in the drawing that holds the
// subassemblies a corridor runs (the runner in stubs/acad makes it for its "assembly" setting).
namespace Autodesk.Civil.DatabaseServices
{
    public class Assembly : Entity
    {
        public string Name { get; set; } = "";
    }
}
