// Stand-in for Autodesk.AutoCAD.DatabaseServices.ObjectContext: a context objects can be shown in (an annotation
// scale); UniqueIdentifier is the id number of the drawing object that holds it (0 for one not yet added).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class ObjectContext
    {
        public virtual string Name { get; set; } = "";
        public long UniqueIdentifier { get; internal set; }
        public string CollectionName { get; internal set; } = "";
    }
}
