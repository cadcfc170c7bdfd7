// Stand-in for Autodesk.AutoCAD.EditorInput.PromptEntityResult: the entity an entity prompt picked.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus status, string text, ObjectId id) : base(status, text) { ObjectId = id; }
        public ObjectId ObjectId { get; }
        public Point3d PickedPoint => Point3d.Origin;
    }
}
