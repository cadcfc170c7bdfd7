// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (its geographic location; see GeoLocationData.cs).
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        /// <summary>The drawing's GeoLocationData; the host's eNotApplicable when the drawing has none.</summary>
        public ObjectId GeoDataObject
        {
            get
            {
                var named = (DBDictionary)NamedObjectsDictionaryId.Target;
                if (named == null || !named.Contains(GeoLocationData.Key)) throw new Exception(ErrorStatus.NotApplicable, "eNotApplicable");
                return named.GetAt(GeoLocationData.Key);
            }
        }
    }
}
