// Stand-in for Autodesk.AutoCAD.EditorInput.Editor.SelectImplied (see Editor.cs): the pickfirst set that
// SetImpliedSelection left; Error when it is empty.
using System.Linq;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        public PromptSelectionResult SelectImplied() =>
            impliedSelection.Length == 0
                ? new PromptSelectionResult(PromptStatus.Error, null)
                : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(impliedSelection.ToList()));
    }
}
