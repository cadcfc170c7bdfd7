// Stand-in for Autodesk.AutoCAD.EditorInput.PromptSelectionResult: a selection prompt's status and set.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptSelectionResult
    {
        internal PromptSelectionResult(PromptStatus status, SelectionSet value) { Status = status; Value = value; }
        public PromptStatus Status { get; }
        public SelectionSet Value { get; }
    }
}
