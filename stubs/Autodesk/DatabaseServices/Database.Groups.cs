// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (continued): the group dictionary.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        /// <summary>The group dictionary (ACAD_GROUP in the named objects).</summary>
        public ObjectId GroupDictionaryId
        {
            get
            {
                var nod = (DBDictionary)namedObjects;
                if (nod.Contains("ACAD_GROUP")) return nod.GetAt("ACAD_GROUP");
                var groups = new DBDictionary();
                nod.SetAt("ACAD_GROUP", groups);
                return groups.ObjectId;
            }
        }
    }
}
