// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database's layout dictionary (ACAD_LAYOUT of the named objects).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public ObjectId LayoutDictionaryId => AutodeskHost.LayoutDictionary.Layouts(this)?.ObjectId ?? ObjectId.Null;
    }
}
