using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using System.Collections.Generic;

namespace PlaceBlockGroupCore.Drawing
{
    /// <summary>
    /// Selection helpers for the 2D placement path: the lines-and-polylines type filter, and a
    /// selection that takes the filter's entity types or the civil types it accepts.
    /// </summary>
    public static class Editor2dUtility
    {
        public static TypedValue[] LinesAndPolylinesFilter()
        {
            return new[] { new TypedValue((int)DxfCode.Start, "LINE,ARC,LWPOLYLINE,POLYLINE") };
        }

        public static PromptSelectionResult GetSelectionEntityOfTypes(this Editor editor, PromptSelectionOptions options, AcceptedTypeFilter filter)
        {
            var values = new List<TypedValue> { new TypedValue((int)DxfCode.Operator, "<OR") };
            if (filter.TypeFilter != null) values.AddRange(filter.TypeFilter);
            if ((filter.AcceptedTypes & AcceptedTypeFilter.TypeAccepted.CivilAlignment) != 0)
                values.Add(new TypedValue((int)DxfCode.Start, "AECC_ALIGNMENT"));
            values.Add(new TypedValue((int)DxfCode.Operator, "OR>"));
            return editor.GetSelection(options, new SelectionFilter(values.ToArray()));
        }
    }
}
