// Stand-in for Autodesk.AutoCAD.EditorInput.PromptNestedEntityOptions: a pick of an entity nested in a block or
// attached drawing; the stand-in picks only at the non-interactive pick point.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptNestedEntityOptions : PromptOptions
    {
        public PromptNestedEntityOptions(string message) : base(message) { }
        public Point3d NonInteractivePickPoint { get; set; }
        public bool UseNonInteractivePickPoint { get; set; }
    }
}
