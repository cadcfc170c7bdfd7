// Stand-in for Autodesk.AutoCAD.EditorInput.PromptIntegerResult: the value a integer prompt read.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptIntegerResult : PromptResult
    {
        internal PromptIntegerResult(PromptStatus status, string text, int value) : base(status, text) { Value = value; }
        public int Value { get; }
    }
}
