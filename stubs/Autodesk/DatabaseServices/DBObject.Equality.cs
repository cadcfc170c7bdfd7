// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBObject (continued): the host's wrappers compare with = and <>
// (Visual Basic) as the same object or both nothing.
namespace Autodesk.AutoCAD.DatabaseServices
{
#pragma warning disable CS0660, CS0661 // equality stays reference equality
    public partial class DBObject
    {
        public static bool operator ==(DBObject a, DBObject b) => ReferenceEquals(a, b);
        public static bool operator !=(DBObject a, DBObject b) => !ReferenceEquals(a, b);
    }
#pragma warning restore CS0660, CS0661
}
