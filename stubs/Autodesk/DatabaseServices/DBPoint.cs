// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBPoint: a point entity.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBPoint : Entity
    {
        public DBPoint() { }
    }
}
