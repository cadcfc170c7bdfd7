// Stand-in for the civil extension Database.GetCivilAlignmentIds: the alignments of a drawing.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public static class DatabaseCivilExtensions
    {
        public static ObjectIdCollection GetCivilAlignmentIds(this Database db) =>
            Autodesk.Civil.ApplicationServices.CivilDocument.GetCivilDocument(db).GetAlignmentIds();
    }
}
