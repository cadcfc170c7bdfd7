// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database.Textstyle: the drawing's current text style (its
// "Standard" style until one is set).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        private ObjectId textstyle = ObjectId.Null;

        public ObjectId Textstyle
        {
            get
            {
                if (!textstyle.IsNull || TextStyleTableId.IsNull) return textstyle;
                var table = TextStyleTableId.Target as TextStyleTable;
                return table != null && table.Has("Standard") ? table["Standard"] : ObjectId.Null;
            }
            set => textstyle = value;
        }
    }
}
