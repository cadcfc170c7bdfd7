// Stand-in for Autodesk.AutoCAD.DatabaseServices.DictionaryWithDefaultDictionary: a dictionary with a default entry
// (the plot style name dictionary ACAD_PLOTSTYLENAME is of this kind).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DictionaryWithDefaultDictionary : DBDictionary
    {
        private ObjectId defaultId;
        public ObjectId DefaultId { get => defaultId; set { RecordChange(); defaultId = value; } }
    }
}
