// Stand-in for Autodesk.AutoCAD.EditorInput.SelectionFilter: the typed values a selection must match (entity
// type 0, layer 8, block name 2, colour 62, application of extended data 1001; -4 "<or" "or>" "<and" "and>"
// "<not" "not>" group them). Names take the host's wild cards (* ? # @ and comma lists), without case.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectionFilter
    {
        public SelectionFilter(TypedValue[] value) { Value = value ?? new TypedValue[0]; }
        public TypedValue[] GetFilter() => (TypedValue[])Value.Clone();
        internal TypedValue[] Value { get; }
    }
}
