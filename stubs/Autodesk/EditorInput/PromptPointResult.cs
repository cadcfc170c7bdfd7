// Stand-in for Autodesk.AutoCAD.EditorInput.PromptPointResult: the value a point prompt read.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus status, string text, Autodesk.AutoCAD.Geometry.Point3d value) : base(status, text) { Value = value; }
        public Autodesk.AutoCAD.Geometry.Point3d Value { get; }
    }
}
