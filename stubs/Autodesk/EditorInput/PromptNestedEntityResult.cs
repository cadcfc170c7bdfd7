// Stand-in for Autodesk.AutoCAD.EditorInput.PromptNestedEntityResult: the nested entity a nested pick found.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptNestedEntityResult : PromptEntityResult
    {
        internal PromptNestedEntityResult(PromptStatus status, ObjectId id) : base(status, "", id) { }
    }
}
