// Stand-in for Autodesk.AutoCAD.EditorInput.PromptDoubleResult: the value a double prompt read.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptDoubleResult : PromptResult
    {
        internal PromptDoubleResult(PromptStatus status, string text, double value) : base(status, text) { Value = value; }
        public double Value { get; }
    }
}
