// Stand-in for Autodesk.Civil.DatabaseServices.NoteLabel: a general note label, placed in model space.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class NoteLabel : Label
    {
        /// <summary>Adds a note label with the style at the location to the working drawing's model space.</summary>
        public static ObjectId Create(Point3d location, ObjectId styleId, ObjectId markerStyleId) =>
            Create(HostApplicationServices.WorkingDatabase, location, styleId, markerStyleId);

        public static ObjectId Create(Database database, Point3d location, ObjectId styleId, ObjectId markerStyleId)
        {
            var label = new NoteLabel { LabelLocation = location, StyleId = styleId };
            var ms = (BlockTableRecord)SymbolUtilityServices.GetBlockModelSpaceId(database).Target;
            return ms.AppendEntity(label);
        }
    }
}
