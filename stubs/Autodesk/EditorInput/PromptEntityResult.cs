// Stand-in for Autodesk.AutoCAD.EditorInput.PromptEntityResult: the entity an entity prompt picked.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus status, string text, ObjectId id) : this(status, text, id, Point3d.Origin) { }
        internal PromptEntityResult(PromptStatus status, string text, ObjectId id, Point3d pickedPoint) : base(status, text) { ObjectId = id; PickedPoint = pickedPoint; }
        public ObjectId ObjectId { get; }
        /// <summary>Where the entity was picked: the point typed after its handle ("1A2 10,20"), else the origin.</summary>
        public Point3d PickedPoint { get; }
    }
}
